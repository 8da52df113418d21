' Routes input from clerk-key readers, magnetic stripe readers, two barcode scanners and a
' proximity reader to whichever cKeyboardInstance is current. Open compares each device group's
' stored record with the one from cExternalDevices, then closes and reopens only the groups whose
' record changed, picking a helper by comms mode. Most helpers start one background polling thread
' per group, and its cDeviceStream holds that thread's state. The threads pass reads to
' Instance_OnPacketRecieved, or in the serial MSR case to ProcessStream, and the instance
' re-raises them on its form's thread. OpenInstance and CloseInstance keep a chain through
' PreviousInstanceGUID, so closing one instance reopens the one before it.
Option Explicit On
Option Strict On

Imports System.Threading
Imports EposDatabase
Imports EposDatabase.cExternalDevicesRec

''' <summary>
''' All state is Shared, so a process has a single set of devices. Each device group (Dallas, MSR,
''' scanner 1, scanner 2, proximity) has one port field per comms mode and one cDeviceStream, and
''' callers go through Open, OpenInstance, CloseInstance and Close.
''' </summary>
Public Class cKeyboardInput

#Region "Private Members"

    ''' <summary>
    ''' State shared between the code that opens a group on the caller's thread and that group's
    ''' polling thread. The thread tests m_eThreadState on every pass. The Close*Ports methods set
    ''' it to eAbort and then wait for the thread to put it back to eNOTRunning.
    ''' </summary>
    Private Class cDeviceStream
        ''' <summary>
        ''' Holds partial serial reads until a poll finds no more bytes waiting; each read thread
        ''' clears it when it starts and again after each packet.
        ''' </summary>
        Public m_szStreamData As String
        Public m_eThreadState As eThreadState
        ''' <summary>
        ''' The configuration Open last applied to this group. IsDifferent against the freshly
        ''' loaded record decides whether the group is reopened, and its m_eCommsMode is copied onto
        ''' every registered instance.
        ''' </summary>
        Public m_objExternalDeviceRec As cExternalDevicesRec
        ''' <summary>
        ''' The last clerk key the UPX500 and UPV5500 loops saw, as decimal text, so a key left on
        ''' the reader is not reported again on every poll.
        ''' </summary>
        Public m_szLastRead As String
        ''' <summary>
        ''' Result of the last open attempt. m_szOpenError is passed ByRef to the Open* helpers, and
        ''' Open copies it into cOpenPortsResult when m_bPortOpened is False.
        ''' </summary>
        Public m_bPortOpened As Boolean
        Public m_szOpenError As String
        ''' <summary>
        ''' Non-Nothing means a polling thread was started. Each Open* helper tests it so a group
        ''' never gets a second thread, and each Close*Ports method with a thread sets it back to
        ''' Nothing.
        ''' </summary>
        Public m_objThread As Thread

        ''' <summary>
        ''' eActive keeps a polling loop running, eAbort is the close code's request to stop, and
        ''' eNOTRunning is written by the thread on every exit path; the close code waits for
        ''' eNOTRunning.
        ''' </summary>
        Public Enum eThreadState As Integer
            eNOTRunning = 0
            eActive = 1
            eAbort = 2
        End Enum

        ''' <summary>
        ''' Every group starts with a new, empty device record, and the first Open compares the
        ''' loaded configuration against it.
        ''' </summary>
        Public Sub New()
            m_szStreamData = String.Empty
            m_eThreadState = eThreadState.eNOTRunning
            m_objExternalDeviceRec = New cExternalDevicesRec
            m_szLastRead = String.Empty
            m_bPortOpened = False
            m_szOpenError = String.Empty
            m_objThread = Nothing
        End Sub
    End Class

    ''' <summary>
    ''' One port object per group and comms mode. Nothing means closed. The Open* helpers treat a
    ''' non-Nothing field as already open, so the Close*Ports methods must reset these to Nothing
    ''' before a group can be reopened.
    ''' </summary>
    Private Shared m_objMagSwipeSerialPort As cSerialPortEx = Nothing
    Private Shared m_objMagSwipeUSBPort As cUSB = Nothing

    Private Shared m_objScanner1USBPort As cUSB = Nothing
    Private Shared m_objScanner2USBPort As cUSB = Nothing

    Private Shared m_objDallasUSBPort As cUSB = Nothing

    Private Shared m_objMagSwipeOPOSPort As cOpos = Nothing
    Private Shared m_objScanner1OPOSPort As cOpos = Nothing
    Private Shared m_objScanner2OPOSPort As cOpos = Nothing

    Private Shared m_objScanner1SerialPort As cSerialPortEx = Nothing
    Private Shared m_objScanner2SerialPort As cSerialPortEx = Nothing

    ''' <summary>
    ''' Declared WithEvents so m_objProxReader_OnCardData receives OnCardRead. The proximity reader
    ''' pushes cards through this event and has no polling thread in this class.
    ''' </summary>
    Private Shared WithEvents m_objProximityReader As cProximityReaders = Nothing

    ''' <summary>
    ''' These scanners are triggered by the Print key handlers on the instance form rather than
    ''' polled; this class only creates and closes them.
    ''' </summary>
    Private Shared WithEvents m_objHoneyWellScanner1 As HoneywellDriver.cHoneywellDriver = Nothing
    Private Shared WithEvents m_objHoneyWellScanner2 As HoneywellDriver.cHoneywellDriver = Nothing

    Private Shared m_objDallasSerialPort As cSerialPortEx = Nothing
    Private Shared m_objSharpUPX500Msr As cSharpX500MagReader = Nothing
    Private Shared m_objZonalMSR As cZonalMagReader = Nothing

    ''' <summary>
    ''' Comms object for the MICROS_WS6 MSR mode; MicrosMSRReadThread exits when it is Nothing or
    ''' its port is closed.
    ''' </summary>
    Private Shared m_objMicrosComms As cMicrosComms = Nothing

    ''' <summary>
    ''' Port for the TIMEX Dallas mode, polled by TmxDallasSerialReadThread.
    ''' </summary>
    Private Shared m_objTmxPort As cTimex = Nothing

    ''' <summary>
    ''' One state block per group. Proximity has no thread here, so m_objProximityData only carries
    ''' its record, open flag and error.
    ''' </summary>
    Private Shared m_objDallasData As New cDeviceStream
    Private Shared m_objProximityData As New cDeviceStream
    Private Shared m_objMSRData As New cDeviceStream
    Private Shared m_objScanner1Data As New cDeviceStream
    Private Shared m_objScanner2Data As New cDeviceStream

    ''' <summary>
    ''' Set at the start of Open and passed to logging, port constructors and instance wedges; it
    ''' stays empty until Open has run.
    ''' </summary>
    Private Shared m_szAppPath As String = String.Empty

    ''' <summary>
    ''' Key of the instance that currently receives device packets. Instance_OnPacketRecieved drops
    ''' data when this key is not in m_arrInstances.
    ''' </summary>
    Private Shared m_szThisGUIDInstance As String = String.Empty
    ''' <summary>
    ''' Registry of cKeyboardInstance objects keyed by InstanceGUID. OpenInstance adds entries,
    ''' CloseInstance removes one, and Close clears them all. Closed instances stay registered until
    ''' removed.
    ''' </summary>
    Private Shared m_arrInstances As New Collections.Hashtable

#End Region

#Region "WRITE Thread Methods"

    ''' <summary>
    ''' Creates the MICROS_WS6 comms object, opens it with the app path and starts
    ''' MicrosMSRReadThread. An existing object counts as already open and returns True. On failure
    ''' it returns the open result's error text, and CloseMagSwipePorts closes the object and sets
    ''' the field back to Nothing so a later Open can retry.
    ''' </summary>
    Private Shared Function OpenMicrosWS6MSR(ByRef szError As String) As Boolean

        ' Both branches clear szError, so after a successful call the caller's m_szOpenError never
        ' holds an earlier message.
        If szError Is Nothing Then
            szError = String.Empty
        Else
            szError = String.Empty
        End If

        If (m_objMicrosComms Is Nothing) Then
            m_objMicrosComms = New cMicrosComms
            Dim objOpenResult As cMicrosComms.cOpenResult = m_objMicrosComms.Open(m_szAppPath, True)

            If Not objOpenResult.m_bError Then

                ' Only one thread per group. Open calls CloseMagSwipePorts before reconfiguring,
                ' and that sets m_objThread to Nothing, so a new mode gets a new thread.
                If (m_objMSRData.m_objThread Is Nothing) Then
                    m_objMSRData.m_objThread = New Threading.Thread(AddressOf MicrosMSRReadThread)
                    m_objMSRData.m_objThread.Name = "MicrosMSRReadThread"
                    m_objMSRData.m_objThread.Start()
                End If

                Return True
            Else
                szError = objOpenResult.m_szError
                CloseMagSwipePorts(False)
                Return False
            End If
        Else
            Return True
        End If

    End Function


    ''' <summary>
    ''' Same pattern for the Zonal_700u_RS232 mode. It builds cZonalMagReader with the app path,
    ''' calls OpenReader, which fills szError on failure, and starts ZonalReadThread. On failure the
    ''' MSR group is closed so m_objZonalMSR is Nothing again.
    ''' </summary>
    Private Shared Function OpenZonali700oMSR(ByRef szError As String) As Boolean

        If szError Is Nothing Then
            szError = String.Empty
        Else
            szError = String.Empty
        End If

        If m_objZonalMSR Is Nothing Then
            m_objZonalMSR = New cZonalMagReader(m_szAppPath)
            If m_objZonalMSR.OpenReader(szError) Then

                If (m_objMSRData.m_objThread Is Nothing) Then
                    m_objMSRData.m_objThread = New Threading.Thread(AddressOf ZonalReadThread)
                    m_objMSRData.m_objThread.Name = "ZonalMSRReadThread"
                    m_objMSRData.m_objThread.Start()
                End If

                Return True
            Else
                CloseMagSwipePorts(False)
                Return False
            End If

        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Same pattern for the UPX500 MSR mode: cSharpX500MagReader is opened through OpenReader and
    ''' UPX500MSRReadThread is started. A failure leaves szError as OpenReader set it and closes the
    ''' MSR group.
    ''' </summary>
    Private Shared Function OpenUPX500Msr(ByRef szError As String) As Boolean

        If szError Is Nothing Then
            szError = String.Empty
        Else
            szError = String.Empty
        End If

        If m_objSharpUPX500Msr Is Nothing Then
            m_objSharpUPX500Msr = New cSharpX500MagReader
            If m_objSharpUPX500Msr.OpenReader(3, szError) Then

                If (m_objMSRData.m_objThread Is Nothing) Then
                    m_objMSRData.m_objThread = New Threading.Thread(AddressOf UPX500MSRReadThread)
                    m_objMSRData.m_objThread.Name = "UPX500MSRReadThread"
                    m_objMSRData.m_objThread.Start()
                End If

                Return True
            Else
                CloseMagSwipePorts(False)
                Return False
            End If

        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Probes the UPX500 contactless reader with one native call before starting its polling
    ''' thread. Only a status of 0 with no exception counts as success. The key read here is stored
    ''' in m_szLastRead, so the thread does not report a key that was already on the reader when it
    ''' was opened.
    ''' </summary>
    Private Shared Function OpenSharp_UPX500_DallasReader(ByRef szError As String) As Boolean
        Dim iRetValue As Integer
        Dim iClerkKey As Int64

        If szError Is Nothing Then
            szError = String.Empty
        Else
            szError = String.Empty
        End If


        Try
            Dim iKeyType As Byte
            ' The native call returns a status and fills the key type and key number through its
            ' arguments; only the status and the key are used.
            iRetValue = NativeMethods.GetContactLessClerkKey_UPX500(iKeyType, iClerkKey)

        Catch ex As Exception
            szError = ex.Message
        End Try

        ' Cleared before the outcome is known so a failed probe leaves no key from an earlier
        ' session.
        m_objDallasData.m_szLastRead = String.Empty

        ' An exception forces the status to -1. Without this the failure branch would not run,
        ' because iRetValue would still hold its default of 0.
        If (szError.Length > 0) Then
            iRetValue = -1
        Else
            m_objDallasData.m_szLastRead = iClerkKey.ToString
        End If

        If iRetValue = 0 Then
            If m_objDallasData.m_objThread Is Nothing Then
                m_objDallasData.m_objThread = New Threading.Thread(AddressOf DallasReadThread_UPX500)
                m_objDallasData.m_objThread.Name = "DallasReadThread_UPX500"
                m_objDallasData.m_objThread.Start()
            End If
            Return True
        Else
            ' A non-zero status without an exception gives no message of its own, so fixed text is
            ' supplied for cOpenPortsResult.
            If szError.Length = 0 Then
                szError = "Unable To Read UPX500 Reader"
            End If

            Return False
        End If
    End Function

    ''' <summary>
    ''' Opens the TIMEX Dallas port and starts TmxDallasSerialReadThread, logging every field of the
    ''' open result. Unlike the other helpers it returns the cTimex result itself, and Open takes
    ''' its m_bError and m_szError as the group's open state. When the port already exists it
    ''' returns a new result with an empty error.
    ''' </summary>
    Private Shared Function OpenTmxPort() As cTimex.cOpenPortResult

        Dim objOpenRes As cTimex.cOpenPortResult = Nothing

        If (m_objTmxPort Is Nothing) Then

            m_objTmxPort = New cTimex

            objOpenRes = m_objTmxPort.OpenPort

            cLog.Log(m_szAppPath, cLog.eLogType.Timex, "In OpenTmxPort Result Error = " & objOpenRes.m_bError & " Port = " & objOpenRes.m_iPortNum & " Type = " & objOpenRes.m_iPortType & " Error = " & objOpenRes.m_szError & " Serial = " & objOpenRes.m_szSerialNo)

            If Not objOpenRes.m_bError Then

                If (m_objDallasData.m_objThread Is Nothing) Then
                    cLog.Log(m_szAppPath, cLog.eLogType.Timex, "In OpenTmxPort StartThread")
                    m_objDallasData.m_objThread = New Threading.Thread(AddressOf TmxDallasSerialReadThread)
                    m_objDallasData.m_objThread.Name = "TmxDallasSerialReadThread"

                    ' A failure to start the thread is only logged. The port stays open and the
                    ' returned result still reports the open as it came from OpenPort.
                    Try
                        m_objDallasData.m_objThread.Start()
                    Catch ex As Exception
                        cLog.Log(m_szAppPath, cLog.eLogType.Timex, "In OpenTmxPort Exception Starting Thread: " & ex.Message, cLog.SeverityLevel.eHigh)
                    End Try
                End If
            End If
        Else
            cLog.Log(m_szAppPath, cLog.eLogType.Timex, "In OpenTmxPort Already Open")
            objOpenRes = New cTimex.cOpenPortResult
            objOpenRes.m_szError = String.Empty
        End If

        Return objOpenRes
    End Function

    ''' <summary>
    ''' Probes the UPV5500 reader once. If the native call does not throw, it stores the current key
    ''' in m_szLastRead and starts DallasReadThread_UPV5500. Success depends only on whether an
    ''' exception occurred, so szError is either empty or the exception message.
    ''' </summary>
    Private Shared Function OpenSharp_UPV5500_DallasReader(ByRef szError As String) As Boolean
        Dim iClerkKey As Int64

        If szError Is Nothing Then
            szError = String.Empty
        Else
            szError = String.Empty
        End If

        Try
            Dim iKeyType As Byte
            ' The status returned by this call is not kept; only the key filled through the second
            ' argument is used.
            NativeMethods.GetContactLessClerkKey_UPV5500(iKeyType, iClerkKey)
        Catch ex As Exception
            szError = ex.Message
        End Try

        m_objDallasData.m_szLastRead = String.Empty

        If (szError.Length = 0) Then
            m_objDallasData.m_szLastRead = iClerkKey.ToString
        End If

        If (szError.Length = 0) Then
            If m_objDallasData.m_objThread Is Nothing Then
                m_objDallasData.m_objThread = New Threading.Thread(AddressOf DallasReadThread_UPV5500)
                m_objDallasData.m_objThread.Name = "DallasReadThread_UPV5500"
                m_objDallasData.m_objThread.Start()
            End If

            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Polls the UPV5500 reader about every 230 ms while the Dallas group is eActive, reporting a
    ''' key only when it changes. Example: reading 1234 twice reports eDallasKey "1234" once. A
    ''' later read of 1 reports eNoDeviceRead. A following 1234 is reported again, because
    ''' m_szLastRead is now "1".
    ''' </summary>
    Private Shared Sub DallasReadThread_UPV5500()
        Dim iClerkKey As Int64
        Dim iRetValue As Int64

        m_objDallasData.m_eThreadState = cDeviceStream.eThreadState.eActive
        m_objDallasData.m_szStreamData = String.Empty

        Try
            Do While m_objDallasData.m_eThreadState = cDeviceStream.eThreadState.eActive
                Try
                    Dim iKeyType As Byte
                    iRetValue = NativeMethods.GetContactLessClerkKey_UPV5500(iKeyType, iClerkKey)
                Catch ex As Exception
                    iRetValue = -1
                End Try

                ' A zero key is skipped and does not update m_szLastRead. Lifting the key and
                ' presenting the same one again gives no new packet unless a key of 1 or below was
                ' seen in between.
                If (iRetValue = 0) AndAlso (Not iClerkKey = 0) AndAlso (Not iClerkKey.ToString = m_objDallasData.m_szLastRead) Then
                    ' Non-zero keys of 1 or below, negatives included, are reported as
                    ' eNoDeviceRead with empty tracks; larger keys become decimal text.
                    If (iClerkKey <= 1) Then
                        Instance_OnPacketRecieved(cKeyboardWedge.ReaderTypes.eNoDeviceRead, String.Empty, String.Empty, String.Empty)
                    Else
                        Instance_OnPacketRecieved(cKeyboardWedge.ReaderTypes.eDallasKey, iClerkKey.ToString, String.Empty, String.Empty)
                    End If

                    m_objDallasData.m_szLastRead = iClerkKey.ToString
                End If

                System.Threading.Thread.Sleep(230)
            Loop

        Catch ex As Exception
            ' The state is reset in Catch, Finally and after the Try. CloseDallasPorts waits for
            ' eNOTRunning, so the thread must reach it on every exit path.
            m_objDallasData.m_szLastRead = String.Empty
            m_objDallasData.m_eThreadState = cDeviceStream.eThreadState.eNOTRunning
        Finally
            m_objDallasData.m_szLastRead = String.Empty
            m_objDallasData.m_eThreadState = cDeviceStream.eThreadState.eNOTRunning
        End Try

        m_objDallasData.m_szLastRead = String.Empty
        m_objDallasData.m_eThreadState = cDeviceStream.eThreadState.eNOTRunning

    End Sub

    ''' <summary>
    ''' The one delivery point for polling threads and the proximity event. It looks up the current
    ''' instance by m_szThisGUIDInstance and calls SafeRaiseEventOnPacketRecieved with a Nothing
    ''' sender. It runs on the reader's thread, and the instance marshals to its form. With no
    ''' current instance the packet is dropped.
    ''' </summary>
    Private Shared Sub Instance_OnPacketRecieved(ByVal eSwipeType As cKeyboardWedge.ReaderTypes, ByVal szTrack1Data As String, ByVal szTrack2Data As String, ByVal szTrack3Data As String)
        If m_arrInstances.ContainsKey(m_szThisGUIDInstance) Then
            Dim objInstance As cKeyboardInstance

            objInstance = CType(m_arrInstances(m_szThisGUIDInstance), cKeyboardInstance)

            If Not objInstance Is Nothing Then
                objInstance.SafeRaiseEventOnPacketRecieved(Nothing, New cKeyboardWedge.PacketRecievedEventArgs(eSwipeType, szTrack1Data, szTrack2Data, szTrack3Data))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same polling and duplicate filtering as DallasReadThread_UPV5500, using the UPX500 native
    ''' call. Its first comparison is against the key that OpenSharp_UPX500_DallasReader stored. On
    ''' exit it resets the thread state but keeps m_szLastRead.
    ''' </summary>
    Private Shared Sub DallasReadThread_UPX500()
        Dim iClerkKey As Int64
        Dim iRetValue As Int64

        m_objDallasData.m_eThreadState = cDeviceStream.eThreadState.eActive
        m_objDallasData.m_szStreamData = String.Empty

        Try

            Do While m_objDallasData.m_eThreadState = cDeviceStream.eThreadState.eActive
                Try
                    Dim iKeyType As Byte
                    iRetValue = NativeMethods.GetContactLessClerkKey_UPX500(iKeyType, iClerkKey)
                Catch ex As Exception
                    iRetValue = -1
                End Try

                If (iRetValue = 0) AndAlso (Not iClerkKey = 0) AndAlso (Not iClerkKey.ToString = m_objDallasData.m_szLastRead) Then
                    If (iClerkKey <= 1) Then
                        Instance_OnPacketRecieved(cKeyboardWedge.ReaderTypes.eNoDeviceRead, String.Empty, String.Empty, String.Empty)
                    Else
                        Instance_OnPacketRecieved(cKeyboardWedge.ReaderTypes.eDallasKey, iClerkKey.ToString, String.Empty, String.Empty)
                    End If

                    m_objDallasData.m_szLastRead = iClerkKey.ToString
                End If

                System.Threading.Thread.Sleep(230)
            Loop
        Catch ex As Exception
            m_objDallasData.m_eThreadState = cDeviceStream.eThreadState.eNOTRunning
        Finally
            m_objDallasData.m_eThreadState = cDeviceStream.eThreadState.eNOTRunning
        End Try

        m_objDallasData.m_eThreadState = cDeviceStream.eThreadState.eNOTRunning

    End Sub

    ''' <summary>
    ''' Polls m_objMicrosComms.ReadMSR while the MSR group is eActive and the port is open. After a
    ''' good read it polls again at once. A failed read or an ordinary exception waits 230 ms before
    ''' the next try.
    ''' </summary>
    Private Shared Sub MicrosMSRReadThread()
        Dim objResult As cMicrosComms.cReadMSRResult

        m_objMSRData.m_eThreadState = cDeviceStream.eThreadState.eActive
        m_objMSRData.m_szStreamData = String.Empty

        Try
            Do While m_objMSRData.m_eThreadState = cDeviceStream.eThreadState.eActive

                ' Leaves the loop once CloseMagSwipePorts has released the comms object or the
                ' port has closed, instead of calling into a closed port.
                If (m_objMicrosComms Is Nothing) OrElse Not m_objMicrosComms.PortOpen Then
                    Exit Do
                End If

                Try
                    objResult = m_objMicrosComms.ReadMSR

                    ' A good read beeps and is forwarded with m_arrTrackData entries 0, 1 and 2 as
                    ' tracks 1, 2 and 3.
                    If objResult.m_bOK Then
                        CustomControl.Sounds.DoBeep(1000, 100, True)
                        Instance_OnPacketRecieved(cKeyboardWedge.ReaderTypes.eMagSwipe, objResult.m_arrTrackData(0), objResult.m_arrTrackData(1), objResult.m_arrTrackData(2))
                    Else
                        System.Threading.Thread.Sleep(230)
                    End If
                Catch ex As Threading.ThreadAbortException
                    ' On a ThreadAbortException the loop condition is made false. The runtime
                    ' raises the abort again at the end of this Catch, so the outer Catch and
                    ' Finally still run. Any other exception counts as a failed read.
                    m_objMSRData.m_eThreadState = cDeviceStream.eThreadState.eNOTRunning
                Catch ex As Exception
                    System.Threading.Thread.Sleep(230)
                End Try
            Loop
        Catch ex As Exception
            m_objMSRData.m_eThreadState = cDeviceStream.eThreadState.eNOTRunning
        Finally
            m_objMSRData.m_eThreadState = cDeviceStream.eThreadState.eNOTRunning
        End Try

        m_objMSRData.m_eThreadState = cDeviceStream.eThreadState.eNOTRunning

    End Sub

    ''' <summary>
    ''' Polls m_objZonalMSR.ReadTracks every 230 ms and forwards reads that have data as tracks 1 to
    ''' 3, with a beep. It copies the field to a local each pass, so once a close sets the field to
    ''' Nothing the loop ends at the next check. Exceptions from a read are swallowed so one bad
    ''' read does not stop polling.
    ''' </summary>
    Private Shared Sub ZonalReadThread()
        Dim objResult As cZonalMagReader.cTrackResult
        Dim objX100 As cZonalMagReader

        m_objMSRData.m_eThreadState = cDeviceStream.eThreadState.eActive
        m_objMSRData.m_szStreamData = String.Empty

        Try
            Do While m_objMSRData.m_eThreadState = cDeviceStream.eThreadState.eActive

                ' Reading a Shared field does not normally throw; the Try only makes sure a
                ' Nothing copy ends the loop.
                Try
                    objX100 = m_objZonalMSR
                Catch ex As Exception
                    objX100 = Nothing
                End Try

                If (objX100 Is Nothing) Then
                    Exit Do
                End If

                Try
                    objResult = objX100.ReadTracks

                    If objResult.HasData Then
                        CustomControl.Sounds.DoBeep(1000, 100, True)
                        Instance_OnPacketRecieved(cKeyboardWedge.ReaderTypes.eMagSwipe, objResult.m_arrTrackData(0), objResult.m_arrTrackData(1), objResult.m_arrTrackData(2))
                    End If
                Catch ex As Exception
                End Try

                System.Threading.Thread.Sleep(230)
            Loop

        Catch ex As Exception
            m_objMSRData.m_eThreadState = cDeviceStream.eThreadState.eNOTRunning
        Finally
            m_objMSRData.m_eThreadState = cDeviceStream.eThreadState.eNOTRunning
        End Try

        m_objMSRData.m_eThreadState = cDeviceStream.eThreadState.eNOTRunning
    End Sub

    ''' <summary>
    ''' Same loop as ZonalReadThread for the UPX500 MSR. Here each track entry is an object, and its
    ''' m_szData text is what gets forwarded.
    ''' </summary>
    Private Shared Sub UPX500MSRReadThread()
        Dim objResult As cSharpX500MagReader.cTrackResult
        Dim objSharpX500 As cSharpX500MagReader

        m_objMSRData.m_eThreadState = cDeviceStream.eThreadState.eActive
        m_objMSRData.m_szStreamData = String.Empty

        Try
            Do While m_objMSRData.m_eThreadState = cDeviceStream.eThreadState.eActive

                Try
                    objSharpX500 = m_objSharpUPX500Msr
                Catch ex As Exception
                    objSharpX500 = Nothing
                End Try

                If objSharpX500 Is Nothing Then
                    Exit Do
                End If

                Try
                    objResult = m_objSharpUPX500Msr.ReadTracks

                    If objResult.m_bHasData Then
                        CustomControl.Sounds.DoBeep(1000, 100, True)
                        Instance_OnPacketRecieved(cKeyboardWedge.ReaderTypes.eMagSwipe, objResult.m_arrTrackData(0).m_szData, objResult.m_arrTrackData(1).m_szData, objResult.m_arrTrackData(2).m_szData)
                    End If
                Catch ex As Exception
                End Try

                System.Threading.Thread.Sleep(230)
            Loop

        Catch ex As Exception
            m_objMSRData.m_eThreadState = cDeviceStream.eThreadState.eNOTRunning
        Finally
            m_objMSRData.m_eThreadState = cDeviceStream.eThreadState.eNOTRunning
        End Try

        m_objMSRData.m_eThreadState = cDeviceStream.eThreadState.eNOTRunning
    End Sub

    ''' <summary>
    ''' Polls the scanner 1 cOpos port with GetScannerData. A good result becomes one
    ''' eBarCodeScanner packet and polling continues at once; otherwise it waits 200 ms. There is no
    ''' inner Try, so an exception ends the thread and the group stays eNOTRunning until it is
    ''' closed and opened again.
    ''' </summary>
    Private Shared Sub Scanner1OPOSReadThread()
        Dim objOPOSScanner As cOpos.cOPOSScannerResult

        m_objScanner1Data.m_eThreadState = cDeviceStream.eThreadState.eActive
        m_objScanner1Data.m_szStreamData = String.Empty

        Try
            Do While m_objScanner1Data.m_eThreadState = cDeviceStream.eThreadState.eActive

                If (m_objScanner1OPOSPort Is Nothing) Then
                    Exit Do
                End If

                objOPOSScanner = m_objScanner1OPOSPort.GetScannerData

                If objOPOSScanner.m_bOK Then
                    Instance_OnPacketRecieved(cKeyboardWedge.ReaderTypes.eBarCodeScanner, objOPOSScanner.m_szData, String.Empty, String.Empty)
                Else
                    Thread.Sleep(200)
                End If
            Loop
        Catch ex As Exception
            m_objScanner1Data.m_eThreadState = cDeviceStream.eThreadState.eNOTRunning
        Finally
            m_objScanner1Data.m_eThreadState = cDeviceStream.eThreadState.eNOTRunning
        End Try

        m_objScanner1Data.m_eThreadState = cDeviceStream.eThreadState.eNOTRunning
    End Sub

    ''' <summary>
    ''' Scanner 2 copy of Scanner1OPOSReadThread, working on m_objScanner2OPOSPort and
    ''' m_objScanner2Data.
    ''' </summary>
    Private Shared Sub Scanner2OPOSReadThread()
        Dim objOPOSScanner As cOpos.cOPOSScannerResult

        m_objScanner2Data.m_eThreadState = cDeviceStream.eThreadState.eActive
        m_objScanner2Data.m_szStreamData = String.Empty

        Try

            Do While m_objScanner2Data.m_eThreadState = cDeviceStream.eThreadState.eActive

                If (m_objScanner2OPOSPort Is Nothing) Then
                    Exit Do
                End If

                objOPOSScanner = m_objScanner2OPOSPort.GetScannerData

                If objOPOSScanner.m_bOK Then
                    Instance_OnPacketRecieved(cKeyboardWedge.ReaderTypes.eBarCodeScanner, objOPOSScanner.m_szData, String.Empty, String.Empty)
                Else
                    Thread.Sleep(200)
                End If
            Loop
        Catch ex As Exception
            m_objScanner2Data.m_eThreadState = cDeviceStream.eThreadState.eNOTRunning
        Finally
            m_objScanner2Data.m_eThreadState = cDeviceStream.eThreadState.eNOTRunning
        End Try

        m_objScanner2Data.m_eThreadState = cDeviceStream.eThreadState.eNOTRunning
    End Sub

    ''' <summary>
    ''' Same loop for the MSR cOpos port. GetMSRData returns the three tracks as separate strings,
    ''' which are forwarded together as one eMagSwipe packet.
    ''' </summary>
    Private Shared Sub MSROPOSReadThread()
        Dim objOPOSMSR As cOpos.cOPOSMSRResult

        m_objMSRData.m_eThreadState = cDeviceStream.eThreadState.eActive
        m_objMSRData.m_szStreamData = String.Empty

        Try
            Do While m_objMSRData.m_eThreadState = cDeviceStream.eThreadState.eActive

                If (m_objMagSwipeOPOSPort Is Nothing) Then
                    Exit Do
                End If

                objOPOSMSR = m_objMagSwipeOPOSPort.GetMSRData

                If objOPOSMSR.m_bOK Then
                    Instance_OnPacketRecieved(cKeyboardWedge.ReaderTypes.eMagSwipe, objOPOSMSR.m_szTrack1, objOPOSMSR.m_szTrack2, objOPOSMSR.m_szTrack3)
                Else
                    Thread.Sleep(200)
                End If
            Loop
        Catch ex As Exception
            m_objMSRData.m_eThreadState = cDeviceStream.eThreadState.eNOTRunning
        Finally
            m_objMSRData.m_eThreadState = cDeviceStream.eThreadState.eNOTRunning
        End Try

        m_objMSRData.m_eThreadState = cDeviceStream.eThreadState.eNOTRunning
    End Sub

    ''' <summary>
    ''' Collects magnetic-stripe bytes from the serial port into m_szStreamData, and treats the
    ''' first poll that finds no bytes waiting as the end of a swipe. The text then goes to the
    ''' current instance's ProcessStream, flagged as serial input, so the cKeyboardWedge parser
    ''' splits the tracks. It sleeps 80 ms after each chunk and 230 ms when idle.
    ''' </summary>
    Private Shared Sub MSRSerialReadThread()
        Dim arrBytes As Byte()
        Dim iBytesRead As Integer
        Dim iBytesToRead As Integer

        m_objMSRData.m_eThreadState = cDeviceStream.eThreadState.eActive
        m_objMSRData.m_szStreamData = String.Empty

        ' Drops anything already in the receive buffer so the first swipe does not begin with
        ' bytes from before the thread started.
        FlushMagSwipeSerialBuffer()

        Try
            Do While m_objMSRData.m_eThreadState = cDeviceStream.eThreadState.eActive

                If (m_objMagSwipeSerialPort Is Nothing) Then
                    Exit Do
                End If

                Try
                    ' A failure to query the port becomes -1, which takes the idle branch instead
                    ' of ending the thread.
                    iBytesToRead = m_objMagSwipeSerialPort.BytesToRead
                Catch ex As Exception
                    iBytesToRead = -1
                End Try

                If iBytesToRead > 0 Then
                    ' Sized to the reported count, e.g. 37 waiting bytes gives indices 0 to 36.
                    ReDim arrBytes(iBytesToRead - 1)

                    Try
                        iBytesRead = m_objMagSwipeSerialPort.Read(arrBytes, 0, arrBytes.Length)
                    Catch ex As Exception
                        iBytesRead = 0
                    End Try

                    If iBytesRead > 0 Then
                        m_objMSRData.m_szStreamData &= ConvertByteArrayToString(arrBytes)
                        System.Threading.Thread.Sleep(80)
                    End If
                Else
                    ' Input has paused and something was collected, so it is handed on, then the
                    ' port is flushed and the buffer cleared for the next swipe.
                    If (Not (m_objMSRData.m_szStreamData.Length = 0)) Then
                        If m_arrInstances.ContainsKey(m_szThisGUIDInstance) Then
                            Dim objInstance As cKeyboardInstance

                            objInstance = CType(m_arrInstances(m_szThisGUIDInstance), cKeyboardInstance)

                            If Not objInstance Is Nothing Then
                                objInstance.ProcessStream(m_objMSRData.m_szStreamData, False, True)
                            End If
                        End If

                        ' The flush waits 200 ms and discards whatever arrived, so bytes that come
                        ' just after the pause are dropped rather than starting a new packet.
                        FlushMagSwipeSerialBuffer()
                        m_objMSRData.m_szStreamData = String.Empty
                    Else
                        System.Threading.Thread.Sleep(230)
                    End If
                End If
            Loop
        Catch ex As Exception
            m_objMSRData.m_eThreadState = cDeviceStream.eThreadState.eNOTRunning
        Finally
            m_objMSRData.m_eThreadState = cDeviceStream.eThreadState.eNOTRunning
        End Try

        m_objMSRData.m_eThreadState = cDeviceStream.eThreadState.eNOTRunning
    End Sub

    ''' <summary>
    ''' Reads HID reports from the USB MSR every 250 ms and forwards reads with a non-zero
    ''' TotalBytes as one eMagSwipe packet. The loop ends when the port field is Nothing, when
    ''' ReadHIDData throws or returns Nothing, or on TimeOut. m_objThread stays set after that, so
    ''' no new thread starts until the group is closed.
    ''' </summary>
    Private Shared Sub MSRUSBReadThread()

        m_objMSRData.m_eThreadState = cDeviceStream.eThreadState.eActive
        m_objMSRData.m_szStreamData = String.Empty

        Try
            Do While m_objMSRData.m_eThreadState = cDeviceStream.eThreadState.eActive

                If (m_objMagSwipeUSBPort Is Nothing) Then
                    Exit Do
                End If

                Dim objMSRData As cUSB.cMSRData
                Try
                    objMSRData = m_objMagSwipeUSBPort.ReadHIDData
                Catch ex As Exception
                    objMSRData = Nothing
                End Try

                If (objMSRData Is Nothing) Then
                    Exit Do
                End If

                ' Only TimeOut and NoError are acted on. Any other error code falls through to the
                ' sleep and polling continues.
                Select Case objMSRData.m_eError
                    Case cUSB.enumError.TimeOut
                        Exit Do

                    Case cUSB.enumError.NoError
                        If objMSRData.TotalBytes > 0 Then
                            Instance_OnPacketRecieved(cKeyboardWedge.ReaderTypes.eMagSwipe, objMSRData.m_szTk1MDataStr, objMSRData.m_szTk2MDataStr, objMSRData.m_szTk3MDataStr)
                        End If
                End Select

                System.Threading.Thread.Sleep(250)
            Loop

        Catch ex As Exception
            m_objMSRData.m_eThreadState = cDeviceStream.eThreadState.eNOTRunning
        Finally
            m_objMSRData.m_eThreadState = cDeviceStream.eThreadState.eNOTRunning
        End Try

        m_objMSRData.m_eThreadState = cDeviceStream.eThreadState.eNOTRunning
    End Sub

    ''' <summary>
    ''' Turns a raw USB report into upper-case hex text of the bytes before the final run of zeros.
    ''' The loop records the index of the first zero in each run of zeros, so the last index
    ''' recorded is where the trailing zeros begin.
    ''' </summary>
    Private Shared Function MakeDallasString(ByVal arrryData() As Byte) As String
        Dim iByte As Byte
        Dim bFirstZeroByte As Boolean
        Dim szVal As String = String.Empty
        Dim iLastByteOfData As Integer

        If (arrryData Is Nothing) OrElse (arrryData.Length = 0) Then
            Return String.Empty
        End If

        iLastByteOfData = 0
        bFirstZeroByte = False

        'Find The First Byte With Value Zero
        'Second And All Following Zero says we have reached end of valid data
        For iOuterLoop As Integer = 0 To (arrryData.Length - 1)
            If (arrryData(iOuterLoop) = CType(0, Byte)) Then
                If (bFirstZeroByte = False) Then
                    iLastByteOfData = iOuterLoop
                End If

                bFirstZeroByte = True
            Else
                bFirstZeroByte = False
            End If
        Next

        ' An index of 0 or 1 means there is no zero byte, or at most one byte before the zeros,
        ' and both give an empty string, which the caller reports as eNoDeviceRead. Example: bytes
        ' 0x12, 0x34, 0, 0 cut at index 2 and give "1234"; bytes 0x12, 0, 0x34, 0, 0 cut at index
        ' 3 and give "120034".
        If (iLastByteOfData <= 1) Then
            Return String.Empty
        End If

        Dim arrDallasKeyCode(iLastByteOfData - 1) As Byte

        System.Array.Copy(arrryData, 0, arrDallasKeyCode, 0, iLastByteOfData)

        For Each iByte In arrDallasKeyCode
            ' Hex omits a leading zero for values below 16, so each byte is padded to two digits,
            ' e.g. 5 becomes "05".
            szVal &= Hex(iByte).ToString.PadLeft(2, "0"c)
        Next

        Return szVal

    End Function

    ''' <summary>
    ''' Polls the USB Dallas reader and turns every report into a packet: eDallasKey when
    ''' MakeDallasString gives text, eNoDeviceRead when it gives an empty string. Flush follows each
    ''' report. The loop has no sleep of its own, so it polls as fast as GetData and Reopen return.
    ''' </summary>
    Private Shared Sub DallasUSBReadThread()
        Dim arrBytes As Byte() = Nothing
        Dim szDallasCode As String = String.Empty

        m_objDallasData.m_eThreadState = cDeviceStream.eThreadState.eActive
        m_objDallasData.m_szStreamData = String.Empty

        Try
            Do While m_objDallasData.m_eThreadState = cDeviceStream.eThreadState.eActive

                If (m_objDallasUSBPort Is Nothing) Then
                    Exit Do
                End If

                ' A port that has closed is reopened here on every pass; while it stays closed no
                ' report is read.
                If Not m_objDallasUSBPort.IsOpen Then
                    m_objDallasUSBPort.Reopen()
                End If

                If m_objDallasUSBPort.IsOpen Then
                    arrBytes = m_objDallasUSBPort.GetData
                Else
                    arrBytes = Nothing
                End If

                If Not arrBytes Is Nothing Then
                    szDallasCode = MakeDallasString(arrBytes)

                    If szDallasCode.Length > 0 Then
                        Instance_OnPacketRecieved(cKeyboardWedge.ReaderTypes.eDallasKey, szDallasCode, String.Empty, String.Empty)
                    Else
                        Instance_OnPacketRecieved(cKeyboardWedge.ReaderTypes.eNoDeviceRead, szDallasCode, String.Empty, String.Empty)
                    End If

                    ' Cleared after each report so the next GetData returns a new read rather than
                    ' the one just handled.
                    m_objDallasUSBPort.Flush()
                End If
            Loop
        Catch ex As Exception
            m_objDallasData.m_eThreadState = cDeviceStream.eThreadState.eNOTRunning
        Finally
            m_objDallasData.m_eThreadState = cDeviceStream.eThreadState.eNOTRunning
        End Try

        m_objDallasData.m_eThreadState = cDeviceStream.eThreadState.eNOTRunning
    End Sub

    ''' <summary>
    ''' Reads barcode reports from the scanner 1 HID port. Each pass reopens a closed port, starts
    ''' an asynchronous read if none is pending, and takes a report with GetReport. A report with
    ''' non-empty StringData becomes an eBarCodeScanner packet, and no report means a 250 ms wait.
    ''' Any exception, including one from GetReport, ends the thread.
    ''' </summary>
    Private Shared Sub Scanner1USBReadThread()

        m_objScanner1Data.m_eThreadState = cDeviceStream.eThreadState.eActive
        m_objScanner1Data.m_szStreamData = String.Empty

        Try
            Do While m_objScanner1Data.m_eThreadState = cDeviceStream.eThreadState.eActive

                If (m_objScanner1USBPort Is Nothing) Then
                    Exit Do
                End If

                If Not m_objScanner1USBPort.IsOpen Then
                    m_objScanner1USBPort.Reopen()
                End If

                Dim objData As cUSB.InputReport

                If m_objScanner1USBPort.IsOpen Then
                    ' Only one read is kept pending at a time; GetReport then collects whatever it
                    ' has produced.
                    If Not m_objScanner1USBPort.ReadOperationPending Then
                        m_objScanner1USBPort.BeginAsyncRead()
                    End If

                    objData = m_objScanner1USBPort.GetReport
                Else
                    objData = Nothing
                End If

                If Not objData Is Nothing Then
                    If objData.StringData.Length > 0 Then
                        Instance_OnPacketRecieved(cKeyboardWedge.ReaderTypes.eBarCodeScanner, objData.StringData, String.Empty, String.Empty)
                    End If
                Else
                    System.Threading.Thread.Sleep(250)
                End If
            Loop
        Catch ex As Exception
            m_objScanner1Data.m_eThreadState = cDeviceStream.eThreadState.eNOTRunning
        Finally
            m_objScanner1Data.m_eThreadState = cDeviceStream.eThreadState.eNOTRunning
        End Try

        m_objScanner1Data.m_eThreadState = cDeviceStream.eThreadState.eNOTRunning
    End Sub

    ''' <summary>
    ''' Scanner 2 form of Scanner1USBReadThread. Here an exception from GetReport counts as no
    ''' report, so the loop waits and retries instead of ending.
    ''' </summary>
    Private Shared Sub Scanner2USBReadThread()

        m_objScanner2Data.m_eThreadState = cDeviceStream.eThreadState.eActive
        m_objScanner2Data.m_szStreamData = String.Empty

        Try
            Do While m_objScanner2Data.m_eThreadState = cDeviceStream.eThreadState.eActive

                If (m_objScanner2USBPort Is Nothing) Then
                    Exit Do
                End If

                If Not m_objScanner2USBPort.IsOpen Then
                    m_objScanner2USBPort.Reopen()
                End If

                Dim objData As cUSB.InputReport

                If m_objScanner2USBPort.IsOpen Then
                    If Not m_objScanner2USBPort.ReadOperationPending Then
                        m_objScanner2USBPort.BeginAsyncRead()
                    End If

                    Try
                        objData = m_objScanner2USBPort.GetReport
                    Catch ex As Exception
                        objData = Nothing
                    End Try
                Else
                    objData = Nothing
                End If

                If Not objData Is Nothing Then
                    If objData.StringData.Length > 0 Then
                        Instance_OnPacketRecieved(cKeyboardWedge.ReaderTypes.eBarCodeScanner, objData.StringData, String.Empty, String.Empty)
                    End If
                Else
                    System.Threading.Thread.Sleep(250)
                End If
            Loop
        Catch ex As Exception
            m_objScanner2Data.m_eThreadState = cDeviceStream.eThreadState.eNOTRunning
        Finally
            m_objScanner2Data.m_eThreadState = cDeviceStream.eThreadState.eNOTRunning
        End Try

        m_objScanner2Data.m_eThreadState = cDeviceStream.eThreadState.eNOTRunning
    End Sub

    ''' <summary>
    ''' Gathers serial barcode bytes until a poll finds none waiting, logs the text, removes every
    ''' CR and LF and raises the rest as one eBarCodeScanner packet. Example: chunks "12345" and
    ''' "678" followed by CR LF, arriving less than 80 ms apart, join and are raised as "12345678".
    ''' </summary>
    Private Shared Sub Scanner1SerialReadThread()
        Dim arrBytes As Byte()

        m_objScanner1Data.m_eThreadState = cDeviceStream.eThreadState.eActive
        m_objScanner1Data.m_szStreamData = String.Empty

        FlushScanner1SerialBuffer()

        Dim iBytesToRead As Integer
        Dim iBytesRead As Integer

        Try
            Do While m_objScanner1Data.m_eThreadState = cDeviceStream.eThreadState.eActive

                If (m_objScanner1SerialPort Is Nothing) Then
                    Exit Do
                End If

                Try
                    iBytesToRead = m_objScanner1SerialPort.BytesToRead
                Catch ex As Exception
                    iBytesToRead = -1
                End Try

                If iBytesToRead > 0 Then
                    ReDim arrBytes(iBytesToRead - 1)

                    Try
                        iBytesRead = m_objScanner1SerialPort.Read(arrBytes, 0, arrBytes.Length)
                    Catch ex As Exception
                        iBytesRead = 0
                    End Try

                    If iBytesRead > 0 Then
                        m_objScanner1Data.m_szStreamData &= ConvertByteArrayToString(arrBytes)
                        System.Threading.Thread.Sleep(80)
                    End If
                Else
                    If (m_objScanner1Data.m_szStreamData.Length > 0) Then

                        cLog.Log(m_szAppPath, cLog.eLogType.SerialScanner1, "Processing String = " & m_objScanner1Data.m_szStreamData)

                        If ((Not (m_objScanner1Data.m_szStreamData Is Nothing)) AndAlso (m_objScanner1Data.m_szStreamData.Length > 0)) Then
                            ' CR and LF are stripped after the length check, so a read made only
                            ' of line endings reaches the instance as an empty string.
                            m_objScanner1Data.m_szStreamData = m_objScanner1Data.m_szStreamData.Replace(Chr(10), "")
                            m_objScanner1Data.m_szStreamData = m_objScanner1Data.m_szStreamData.Replace(Chr(13), "")

                            Instance_OnPacketRecieved(cKeyboardWedge.ReaderTypes.eBarCodeScanner, m_objScanner1Data.m_szStreamData, String.Empty, String.Empty)
                        End If

                        FlushScanner1SerialBuffer()
                        m_objScanner1Data.m_szStreamData = String.Empty
                    Else
                        System.Threading.Thread.Sleep(230)
                    End If
                End If
            Loop
        Catch ex As Exception
            m_objScanner1Data.m_eThreadState = cDeviceStream.eThreadState.eNOTRunning
        Finally
            m_objScanner1Data.m_eThreadState = cDeviceStream.eThreadState.eNOTRunning
        End Try

        m_objScanner1Data.m_eThreadState = cDeviceStream.eThreadState.eNOTRunning
    End Sub

    ''' <summary>
    ''' Scanner 2 copy of Scanner1SerialReadThread, without the logging.
    ''' </summary>
    Private Shared Sub Scanner2SerialReadThread()
        Dim arrBytes As Byte()

        m_objScanner2Data.m_eThreadState = cDeviceStream.eThreadState.eActive
        m_objScanner2Data.m_szStreamData = String.Empty

        FlushScanner2SerialBuffer()

        Dim iBytesToRead As Integer
        Dim iBytesRead As Integer

        Try
            Do While m_objScanner2Data.m_eThreadState = cDeviceStream.eThreadState.eActive

                If (m_objScanner2SerialPort Is Nothing) Then
                    Exit Do
                End If

                Try
                    iBytesToRead = m_objScanner2SerialPort.BytesToRead
                Catch ex As Exception
                    iBytesToRead = -1
                End Try

                If iBytesToRead > 0 Then
                    ReDim arrBytes(iBytesToRead - 1)

                    Try
                        iBytesRead = m_objScanner2SerialPort.Read(arrBytes, 0, arrBytes.Length)
                    Catch ex As Exception
                        iBytesRead = 0
                    End Try

                    If iBytesRead > 0 Then
                        m_objScanner2Data.m_szStreamData &= ConvertByteArrayToString(arrBytes)
                        System.Threading.Thread.Sleep(80)
                    End If
                Else
                    If (m_objScanner2Data.m_szStreamData.Length > 0) Then

                        If ((Not (m_objScanner2Data.m_szStreamData Is Nothing)) AndAlso (m_objScanner2Data.m_szStreamData.Length > 0)) Then
                            m_objScanner2Data.m_szStreamData = m_objScanner2Data.m_szStreamData.Replace(Chr(10), "")
                            m_objScanner2Data.m_szStreamData = m_objScanner2Data.m_szStreamData.Replace(Chr(13), "")

                            Instance_OnPacketRecieved(cKeyboardWedge.ReaderTypes.eBarCodeScanner, m_objScanner2Data.m_szStreamData, String.Empty, String.Empty)
                        End If

                        FlushScanner2SerialBuffer()
                        m_objScanner2Data.m_szStreamData = String.Empty
                    Else
                        System.Threading.Thread.Sleep(230)
                    End If
                End If
            Loop
        Catch ex As Exception
            m_objScanner2Data.m_eThreadState = cDeviceStream.eThreadState.eNOTRunning
        Finally
            m_objScanner2Data.m_eThreadState = cDeviceStream.eThreadState.eNOTRunning
        End Try

        m_objScanner2Data.m_eThreadState = cDeviceStream.eThreadState.eNOTRunning
    End Sub

    ''' <summary>
    ''' True for Nothing, an empty string or text made only of '0' characters. For example "0000"
    ''' gives True and "0010" gives False. DallasSerialReadThread uses it to tell an empty reader
    ''' from a key.
    ''' </summary>
    Private Shared Function AllZero(ByVal szData As String) As Boolean
        If (szData Is Nothing) Then
            Return True
        End If

        Dim iIter As Char

        For Each iIter In szData
            If Not (CStr(iIter) = "0") Then
                Return False
            End If
        Next

        Return True

    End Function

    ''' <summary>
    ''' Polls the TIMEX port every 200 ms and raises a packet only when m_szReturn differs from the
    ''' last successful read, so a key left on the reader is reported once. A change with
    ''' m_bDallasKeyOff set becomes eNoDeviceRead, and otherwise a non-empty return becomes
    ''' eDallasKey. Every entry and exit is logged.
    ''' </summary>
    Private Shared Sub TmxDallasSerialReadThread()
        Dim objResult As cTimex.cReadPortResult

        m_objDallasData.m_eThreadState = cDeviceStream.eThreadState.eActive
        m_objDallasData.m_szStreamData = String.Empty
        Dim szLastRetState As String = String.Empty
        Dim szLastError As String = String.Empty

        cLog.Log(m_szAppPath, cLog.eLogType.Timex, "In TmxDallasSerialReadThread")

        Try
            Do While m_objDallasData.m_eThreadState = cDeviceStream.eThreadState.eActive

                If (m_objTmxPort Is Nothing) Then
                    cLog.Log(m_szAppPath, cLog.eLogType.Timex, "Out TmxDallasSerialReadThread m_objTmxPort NULL")
                    Exit Do
                End If

                objResult = m_objTmxPort.ReadPort

                If Not objResult.m_bError Then
                    ' szLastRetState starts empty, so the first non-empty return is always
                    ' reported. A change to an empty return is recorded, but it raises a packet
                    ' only when m_bDallasKeyOff is set.
                    If szLastRetState <> objResult.m_szReturn Then
                        szLastRetState = objResult.m_szReturn
                        If objResult.m_bDallasKeyOff Then
                            Instance_OnPacketRecieved(cKeyboardWedge.ReaderTypes.eNoDeviceRead, String.Empty, String.Empty, String.Empty)
                        Else
                            If (objResult.m_szReturn.Length > 0) Then
                                Instance_OnPacketRecieved(cKeyboardWedge.ReaderTypes.eDallasKey, objResult.m_szReturn, String.Empty, String.Empty)
                            End If
                        End If
                    End If
                Else
                    ' A read error is logged only when its text differs from the last error
                    ' logged, so a port that keeps failing writes one line per distinct message.
                    If (Not szLastError = objResult.m_szError) Then
                        cLog.Log(m_szAppPath, cLog.eLogType.Timex, "TmxDallasSerialReadThread - Read Error = " & objResult.m_szError & " Ret = " & objResult.m_szReturn)
                        szLastError = objResult.m_szError
                    End If
                End If

                System.Threading.Thread.Sleep(200)

            Loop
        Catch ex As Exception
            cLog.Log(m_szAppPath, cLog.eLogType.Timex, "Out TmxDallasSerialReadThread Ex1: " & ex.Message, cLog.SeverityLevel.eHigh)
            m_objDallasData.m_eThreadState = cDeviceStream.eThreadState.eNOTRunning
        Finally
            m_objDallasData.m_eThreadState = cDeviceStream.eThreadState.eNOTRunning

            cLog.Log(m_szAppPath, cLog.eLogType.Timex, "Out TmxDallasSerialReadThread Finally")
        End Try

        m_objDallasData.m_eThreadState = cDeviceStream.eThreadState.eNOTRunning

        cLog.Log(m_szAppPath, cLog.eLogType.Timex, "Out TmxDallasSerialReadThread End Sub")
    End Sub

    ''' <summary>
    ''' Reads the serial Dallas reader in one of two forms. A single read of exactly 11 bytes that
    ''' begins with 184 and ends with 251 is taken as a binary frame. Any other input is added to
    ''' the buffer as text until a line feed arrives. Both paths flush the port after raising a
    ''' packet.
    ''' </summary>
    Private Shared Sub DallasSerialReadThread()
        Dim arrBytes As Byte()
        Dim iBytesToRead As Integer
        Dim iBytesRead As Integer
        Dim iClerkCode As Int64 = -1
        Dim iLocateEndChar As Integer
        Dim bBarCodeRead As Boolean = False

        m_objDallasData.m_eThreadState = cDeviceStream.eThreadState.eActive
        m_objDallasData.m_szStreamData = String.Empty

        FlushDallasSerialBuffer()

        Try
            Do While m_objDallasData.m_eThreadState = cDeviceStream.eThreadState.eActive

                If (m_objDallasSerialPort Is Nothing) Then
                    Exit Do
                End If

                Try
                    iBytesToRead = m_objDallasSerialPort.BytesToRead
                Catch ex As Exception
                    iBytesToRead = -1
                End Try

                If iBytesToRead > 0 Then
                    ReDim arrBytes(iBytesToRead - 1)

                    Try
                        iBytesRead = m_objDallasSerialPort.Read(arrBytes, 0, arrBytes.Length)
                    Catch ex As Exception
                        iBytesRead = 0
                    End Try

                    If iBytesRead > 0 Then
                        bBarCodeRead = False

                        ' The frame test needs all 11 bytes to come from one Read. A frame split
                        ' across two reads goes down the text path instead.
                        If (iBytesRead = 11) AndAlso (arrBytes(0) = CType(184, Byte)) AndAlso (arrBytes(10) = CType(251, Byte)) Then
                            bBarCodeRead = True
                        End If

                        If bBarCodeRead Then
                            Try
                                ' Bytes 1 to 8 of the frame are read as an Int64 in the machine's
                                ' byte order. A conversion failure leaves -1.
                                iClerkCode = BitConverter.ToInt64(arrBytes, 1)
                            Catch ex As Exception
                                iClerkCode = -1
                            End Try

                            ' Codes of 0 or below, including the -1 from a failed conversion, are
                            ' reported as eNoDeviceRead with that number as text.
                            If iClerkCode > 0 Then
                                Instance_OnPacketRecieved(cKeyboardWedge.ReaderTypes.eDallasKey, iClerkCode.ToString, String.Empty, String.Empty)
                            Else
                                Instance_OnPacketRecieved(cKeyboardWedge.ReaderTypes.eNoDeviceRead, iClerkCode.ToString, String.Empty, String.Empty)
                            End If

                            FlushDallasSerialBuffer()
                            m_objDallasData.m_szStreamData = String.Empty
                        Else
                            m_objDallasData.m_szStreamData &= ConvertByteArrayToString(arrBytes)

                            ' Only text up to and including the first line feed is kept: Mid is
                            ' 1-based, so it takes iLocateEndChar + 1 characters. Without a line
                            ' feed the text waits in m_szStreamData for the next read.
                            iLocateEndChar = m_objDallasData.m_szStreamData.IndexOf(ChrW(10))

                            If (iLocateEndChar > -1) Then
                                m_objDallasData.m_szStreamData = Mid(m_objDallasData.m_szStreamData, 1, iLocateEndChar + 1)

                                m_objDallasData.m_szStreamData = m_objDallasData.m_szStreamData.Replace(Chr(10), "")
                                m_objDallasData.m_szStreamData = m_objDallasData.m_szStreamData.Replace(Chr(13), "")

                                ' Example: "00000000" followed by CR LF is all zeros once the line
                                ' endings are stripped, so it gives eNoDeviceRead; "0A1B" followed
                                ' by CR LF gives eDallasKey with "0A1B".
                                If AllZero(m_objDallasData.m_szStreamData) Then
                                    Instance_OnPacketRecieved(cKeyboardWedge.ReaderTypes.eNoDeviceRead, m_objDallasData.m_szStreamData, String.Empty, String.Empty)
                                Else
                                    Instance_OnPacketRecieved(cKeyboardWedge.ReaderTypes.eDallasKey, m_objDallasData.m_szStreamData, String.Empty, String.Empty)
                                End If

                                ' The flush drops bytes that came with or after the line feed, so
                                ' each packet starts from a clean buffer.
                                FlushDallasSerialBuffer()
                                m_objDallasData.m_szStreamData = String.Empty
                            End If
                        End If
                    End If
                Else
                    System.Threading.Thread.Sleep(230)
                End If
            Loop
        Catch ex As Exception
            m_objDallasData.m_eThreadState = cDeviceStream.eThreadState.eNOTRunning
        Finally
            m_objDallasData.m_eThreadState = cDeviceStream.eThreadState.eNOTRunning
        End Try

        m_objDallasData.m_eThreadState = cDeviceStream.eThreadState.eNOTRunning
    End Sub


#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Decodes bytes with the code page numbered 858 and falls back to Encoding.Default when
    ''' GetEncoding throws because that code page is unavailable. Nothing gives an empty string. The
    ''' result is assigned to the function name, which is VB's implicit return value.
    ''' </summary>
    Private Shared Function ConvertByteArrayToString(ByVal b As Byte()) As String
        If Not b Is Nothing Then
            Dim objEncoding As System.Text.Encoding

            Try
                objEncoding = System.Text.Encoding.GetEncoding(858)
            Catch ex As Exception
                objEncoding = Nothing
            End Try

            If objEncoding Is Nothing Then
                ConvertByteArrayToString = System.Text.Encoding.Default.GetString(b, 0, b.Length)
            Else
                ConvertByteArrayToString = objEncoding.GetString(b, 0, b.Length)
            End If
        Else
            ConvertByteArrayToString = String.Empty
        End If
    End Function

    ''' <summary>
    ''' Decodes the whole array as UTF-8, with no handling for Nothing.
    ''' </summary>
    Private Shared Function ConvertUTF8ByteArrayToString(ByVal b As Byte()) As String
        Return System.Text.Encoding.UTF8.GetString(b, 0, b.Length)
    End Function

    ''' <summary>
    ''' Creates the serial port if the ByRef argument is Nothing, applies the settings from the
    ''' device record plus 200 ms read and write timeouts, then opens it. Each setting is tried on
    ''' its own and a rejected one is skipped. Only an Open failure fills szError, and the result is
    ''' the port's IsOpen. The caller's field keeps the port even when opening fails, so callers run
    ''' the matching Close*Ports method on failure.
    ''' </summary>
    Friend Shared Function InitPortFromRec(ByRef objSerialPort As cSerialPortEx, ByVal objExternalDeviceRec As cExternalDevicesRec, ByRef szError As String) As Boolean
        Dim bOK As Boolean = False

        If (objSerialPort Is Nothing) Then
            objSerialPort = New cSerialPortEx("cKeyboardInput.InitPortFromRec", m_szAppPath)
        End If

        If szError Is Nothing Then
            szError = String.Empty
        Else
            szError = String.Empty
        End If

        Try
            objSerialPort.BaudRate = objExternalDeviceRec.m_iBaudRate
        Catch ex As Exception
        End Try

        Try
            ' Built from the record's number, e.g. m_iComPort 3 gives "COM3".
            objSerialPort.PortName = "COM" & objExternalDeviceRec.m_iComPort
        Catch ex As Exception
        End Try

        Try
            objSerialPort.WriteTimeout = 200
        Catch ex As Exception
        End Try

        Try
            objSerialPort.ReadTimeout = 200
        Catch ex As Exception
        End Try

        Try
            objSerialPort.Parity = objExternalDeviceRec.m_eParity
        Catch ex As Exception
        End Try

        Try
            objSerialPort.DataBits = objExternalDeviceRec.m_iDataBits
        Catch ex As Exception
        End Try

        Try
            objSerialPort.StopBits = objExternalDeviceRec.m_eStopBits
        Catch ex As Exception
        End Try

        Try
            objSerialPort.DtrEnable = objExternalDeviceRec.m_bDTREnable
        Catch ex As Exception
        End Try

        Try
            objSerialPort.RtsEnable = objExternalDeviceRec.m_bRTSEnable
        Catch ex As Exception
        End Try

        ' The exception message becomes the error text; IsOpen below decides the result.
        Try
            objSerialPort.Open()
        Catch ex As Exception
            szError = ex.Message
        End Try

        Try
            bOK = objSerialPort.IsOpen
        Catch ex As Exception
            bOK = False
        End Try

        Return bOK
    End Function

    ''' <summary>
    ''' Maps the record's m_iUSBPort through cUSBPortMappings to a USB port string, lists MagCard
    ''' devices on it and keeps the first one that opens. If the mapping is missing or empty, or no
    ''' device opens, the MSR group is closed and a fixed error returned. On success
    ''' MSRUSBReadThread is started once. An existing port object counts as already open.
    ''' </summary>
    Private Shared Function OpenHIDMagSwipeUSBPort(ByVal szAppPath As String, ByVal objExternalDeviceRec As cExternalDevicesRec, ByRef szError As String) As Boolean
        Dim bOK As Boolean = False

        If szError Is Nothing Then
            szError = String.Empty
        Else
            szError = String.Empty
        End If

        bOK = False

        If (m_objMagSwipeUSBPort Is Nothing) Then
            m_objMagSwipeUSBPort = New cUSB(szAppPath)

            Dim objUSBPort As cUSBPortMappingsRec = cUSBPortMappings.GetPort(objExternalDeviceRec.m_iUSBPort)

            If (Not objUSBPort Is Nothing) Then
                If (objUSBPort.USBPort.Length > 0) Then
                    ' Candidates are tried in the order GetDevicesList returns them, and the loop
                    ' stops at the first successful Open.
                    For Each objUsrDev As cUSB.cDeviceInfo In m_objMagSwipeUSBPort.GetDevicesList(objUSBPort.USBPort, 0, cUSB.cDeviceInfo.eNumDeviceType.MagCard)

                        If m_objMagSwipeUSBPort.Open(objUsrDev) Then
                            bOK = True
                            Exit For
                        End If

                    Next
                End If
            End If

            ' CloseMagSwipePorts clears m_objMagSwipeUSBPort, which was created above, so the next
            ' Open starts again from a new cUSB.
            If bOK = False Then
                szError = "Failed To Open USB MagSwipe Port"
                CloseMagSwipePorts(False)
            Else
                If m_objMSRData.m_objThread Is Nothing Then
                    m_objMSRData.m_objThread = New Threading.Thread(AddressOf MSRUSBReadThread)
                    m_objMSRData.m_objThread.Name = "MSRUSBReadThread"
                    m_objMSRData.m_objThread.Start()
                End If
            End If
        Else
            bOK = True
        End If

        Return bOK
    End Function

    ''' <summary>
    ''' Dallas form of OpenHIDMagSwipeUSBPort. It lists Dallas-type devices on the mapped port,
    ''' starts DallasUSBReadThread on success, and on failure calls CloseDallasPorts, which sets
    ''' m_objDallasUSBPort back to Nothing.
    ''' </summary>
    Private Shared Function OpenHIDDallasUSBPort(ByVal szAppPath As String, ByVal objExternalDeviceRec As cExternalDevicesRec, ByRef szError As String) As Boolean
        Dim bOK As Boolean = False

        If szError Is Nothing Then
            szError = String.Empty
        Else
            szError = String.Empty
        End If

        bOK = False

        If (m_objDallasUSBPort Is Nothing) Then
            m_objDallasUSBPort = New cUSB(szAppPath)

            Dim objUSBPort As cUSBPortMappingsRec = cUSBPortMappings.GetPort(objExternalDeviceRec.m_iUSBPort)

            If (Not objUSBPort Is Nothing) Then
                If (objUSBPort.USBPort.Length > 0) Then
                    For Each objUsrDev As cUSB.cDeviceInfo In m_objDallasUSBPort.GetDevicesList(objUSBPort.USBPort, 0, cUSB.cDeviceInfo.eNumDeviceType.Dallas)

                        If m_objDallasUSBPort.Open(objUsrDev) Then
                            bOK = True
                            Exit For
                        End If

                    Next
                End If
            End If

            If bOK = False Then
                szError = "Failed To Open USB Dallas Port"
                CloseDallasPorts(False)
            Else
                If m_objDallasData.m_objThread Is Nothing Then
                    m_objDallasData.m_objThread = New Threading.Thread(AddressOf DallasUSBReadThread)
                    m_objDallasData.m_objThread.Name = "DallasUSBReadThread"
                    m_objDallasData.m_objThread.Start()
                End If
            End If
        Else
            bOK = True
        End If

        Return bOK
    End Function

    ''' <summary>
    ''' Scanner 1 form of the HID open: Scanner-type devices, Scanner1USBReadThread on success and
    ''' CloseScanner1Ports on failure.
    ''' </summary>
    Private Shared Function OpenHIDScanner1USBPort(ByVal szAppPath As String, ByVal objExternalDeviceRec As cExternalDevicesRec, ByRef szError As String) As Boolean
        Dim bOK As Boolean = False

        If szError Is Nothing Then
            szError = String.Empty
        Else
            szError = String.Empty
        End If

        bOK = False

        If (m_objScanner1USBPort Is Nothing) Then
            m_objScanner1USBPort = New cUSB(szAppPath)

            Dim objUSBPort As cUSBPortMappingsRec = cUSBPortMappings.GetPort(objExternalDeviceRec.m_iUSBPort)

            If (Not objUSBPort Is Nothing) Then
                If (objUSBPort.USBPort.Length > 0) Then
                    For Each objUsrDev As cUSB.cDeviceInfo In m_objScanner1USBPort.GetDevicesList(objUSBPort.USBPort, 0, cUSB.cDeviceInfo.eNumDeviceType.Scanner)

                        If m_objScanner1USBPort.Open(objUsrDev) Then
                            bOK = True
                            Exit For
                        End If

                    Next
                End If
            End If

            If bOK = False Then
                szError = "Failed To Open USB Scanner Port"
                CloseScanner1Ports(False)
            Else
                If m_objScanner1Data.m_objThread Is Nothing Then
                    m_objScanner1Data.m_objThread = New Threading.Thread(AddressOf Scanner1USBReadThread)
                    m_objScanner1Data.m_objThread.Name = "Scanner1USBReadThread"
                    m_objScanner1Data.m_objThread.Start()
                End If
            End If
        Else
            bOK = True
        End If

        Return bOK
    End Function

    ''' <summary>
    ''' Scanner 2 form of the HID open, using m_objScanner2USBPort, Scanner2USBReadThread and
    ''' CloseScanner2Ports.
    ''' </summary>
    Private Shared Function OpenHIDScanner2USBPort(ByVal szAppPath As String, ByVal objExternalDeviceRec As cExternalDevicesRec, ByRef szError As String) As Boolean
        Dim bOK As Boolean = False

        If szError Is Nothing Then
            szError = String.Empty
        Else
            szError = String.Empty
        End If

        bOK = False

        If (m_objScanner2USBPort Is Nothing) Then
            m_objScanner2USBPort = New cUSB(szAppPath)

            Dim objUSBPort As cUSBPortMappingsRec = cUSBPortMappings.GetPort(objExternalDeviceRec.m_iUSBPort)

            If (Not objUSBPort Is Nothing) Then
                If (objUSBPort.USBPort.Length > 0) Then
                    For Each objUsrDev As cUSB.cDeviceInfo In m_objScanner2USBPort.GetDevicesList(objUSBPort.USBPort, 0, cUSB.cDeviceInfo.eNumDeviceType.Scanner)

                        If m_objScanner2USBPort.Open(objUsrDev) Then
                            bOK = True
                            Exit For
                        End If

                    Next
                End If
            End If

            If bOK = False Then
                szError = "Failed To Open USB Scanner Port"
                CloseScanner2Ports(False)
            Else
                If m_objScanner2Data.m_objThread Is Nothing Then
                    m_objScanner2Data.m_objThread = New Threading.Thread(AddressOf Scanner2USBReadThread)
                    m_objScanner2Data.m_objThread.Name = "Scanner2USBReadThread"
                    m_objScanner2Data.m_objThread.Start()
                End If
            End If
        Else
            bOK = True
        End If

        Return bOK
    End Function

    ''' <summary>
    ''' Checks the record before creating anything, then opens the port through InitPortFromRec and
    ''' starts MSRSerialReadThread, or closes the MSR group on failure. The result stays False when
    ''' the port field is already set.
    ''' </summary>
    Private Shared Function OpenMagSwipeSerialPort(ByVal objExternalDeviceRec As cExternalDevicesRec, ByRef szError As String) As Boolean
        Dim bOK As Boolean = False

        If szError Is Nothing Then
            szError = String.Empty
        Else
            szError = String.Empty
        End If

        ' For example, m_iComPort 0 gives "No Comm Port Selected", and port 2 at 600 baud gives
        ' "No Baud Rate Selected".
        If objExternalDeviceRec.m_iComPort < 1 Then
            szError = "No Comm Port Selected"
            Return False
        ElseIf objExternalDeviceRec.m_iBaudRate < 1200 Then
            szError = "No Baud Rate Selected"
            Return False
        End If

        If (m_objMagSwipeSerialPort Is Nothing) Then
            bOK = InitPortFromRec(m_objMagSwipeSerialPort, objExternalDeviceRec, szError)

            If Not bOK Then
                CloseMagSwipePorts(False)
            Else
                If (m_objMSRData.m_objThread Is Nothing) Then
                    m_objMSRData.m_objThread = New Threading.Thread(AddressOf MSRSerialReadThread)
                    m_objMSRData.m_objThread.Name = "MSRSerialReadThread"
                    m_objMSRData.m_objThread.Start()
                End If
            End If
        End If

        Return bOK
    End Function

    ''' <summary>
    ''' Needs a non-empty OPOSPort name. It opens a cOpos Scanner device by that name and starts
    ''' Scanner1OPOSReadThread. An existing port object counts as already open.
    ''' </summary>
    Private Shared Function OpenScanner1OPOSPort(ByVal objExternalDeviceRec As cExternalDevicesRec, ByRef szError As String) As Boolean
        Dim bOK As Boolean = False

        If szError Is Nothing Then
            szError = String.Empty
        Else
            szError = String.Empty
        End If

        If objExternalDeviceRec.OPOSPort.Length < 1 Then
            szError = "No OPOS Device Selected"
            Return False
        End If

        If (m_objScanner1OPOSPort Is Nothing) Then
            Dim objR As cOpos.cOPOSResult

            m_objScanner1OPOSPort = New cOpos
            objR = m_objScanner1OPOSPort.OpenPort(m_szAppPath, cOpos.cOposDevice.eOposDeviceType.Scanner, objExternalDeviceRec.OPOSPort)

            If Not objR.m_bOK Then
                ' Open passes m_objScanner1Data.m_szOpenError ByRef as szError. Both names
                ' therefore refer to the same field, and this message reaches cOpenPortsResult.
                m_objScanner1Data.m_szOpenError = objR.m_szError
                CloseScanner1Ports(False)
            Else
                bOK = True
                If (m_objScanner1Data.m_objThread Is Nothing) Then
                    m_objScanner1Data.m_objThread = New Threading.Thread(AddressOf Scanner1OPOSReadThread)
                    m_objScanner1Data.m_objThread.Name = "Scanner1OPOSReadThread"
                    m_objScanner1Data.m_objThread.Start()
                End If
            End If
        Else
            bOK = True
        End If

        Return bOK
    End Function

    ''' <summary>
    ''' Scanner 2 form of OpenScanner1OPOSPort, writing its error to
    ''' m_objScanner2Data.m_szOpenError, the field Open passes as szError.
    ''' </summary>
    Private Shared Function OpenScanner2OPOSPort(ByVal objExternalDeviceRec As cExternalDevicesRec, ByRef szError As String) As Boolean
        Dim bOK As Boolean = False

        If szError Is Nothing Then
            szError = String.Empty
        Else
            szError = String.Empty
        End If

        If objExternalDeviceRec.OPOSPort.Length < 1 Then
            szError = "No OPOS Device Selected"
            Return False
        End If

        If (m_objScanner2OPOSPort Is Nothing) Then
            Dim objR As cOpos.cOPOSResult

            m_objScanner2OPOSPort = New cOpos
            objR = m_objScanner2OPOSPort.OpenPort(m_szAppPath, cOpos.cOposDevice.eOposDeviceType.Scanner, objExternalDeviceRec.OPOSPort)

            If Not objR.m_bOK Then
                m_objScanner2Data.m_szOpenError = objR.m_szError
                CloseScanner2Ports(False)
            Else
                bOK = True
                If (m_objScanner2Data.m_objThread Is Nothing) Then
                    m_objScanner2Data.m_objThread = New Threading.Thread(AddressOf Scanner2OPOSReadThread)
                    m_objScanner2Data.m_objThread.Name = "Scanner2OPOSReadThread"
                    m_objScanner2Data.m_objThread.Start()
                End If
            End If
        Else
            bOK = True
        End If

        Return bOK
    End Function

    ''' <summary>
    ''' MSR form of the cOpos open. It uses the MicroMSR device type, starts MSROPOSReadThread, and
    ''' writes failures to m_objMSRData.m_szOpenError, the field Open passes as szError.
    ''' </summary>
    Private Shared Function OpenMagSwipeOPOSPort(ByVal objExternalDeviceRec As cExternalDevicesRec, ByRef szError As String) As Boolean
        Dim bOK As Boolean = False

        If szError Is Nothing Then
            szError = String.Empty
        Else
            szError = String.Empty
        End If

        If objExternalDeviceRec.OPOSPort.Length < 1 Then
            szError = "No OPOS Device Selected"
            Return False
        End If

        If (m_objMagSwipeOPOSPort Is Nothing) Then
            Dim objR As cOpos.cOPOSResult
            m_objMagSwipeOPOSPort = New cOpos
            objR = m_objMagSwipeOPOSPort.OpenPort(m_szAppPath, cOpos.cOposDevice.eOposDeviceType.MicroMSR, objExternalDeviceRec.OPOSPort)

            If Not objR.m_bOK Then
                m_objMSRData.m_szOpenError = objR.m_szError
                CloseMagSwipePorts(False)
            Else
                bOK = True
                If (m_objMSRData.m_objThread Is Nothing) Then
                    m_objMSRData.m_objThread = New Threading.Thread(AddressOf MSROPOSReadThread)
                    m_objMSRData.m_objThread.Name = "MSROPOSReadThread"
                    m_objMSRData.m_objThread.Start()
                End If
            End If
        Else
            bOK = True
        End If

        Return bOK
    End Function

    ''' <summary>
    ''' Reports success without a port, a thread or any check of the record, so Open marks the MSR
    ''' group opened for the Verifone mode.
    ''' </summary>
    Private Shared Function OpenMagSwipeVerifonePort(ByVal objExternalDeviceRec As cExternalDevicesRec, ByRef szError As String) As Boolean
        szError = String.Empty
        Return True
    End Function

    ''' <summary>
    ''' Creates the driver and calls InitScanner. No polling thread is started, because scans are
    ''' driven by the Print key handlers in cKeyboardInstance. A failed init closes the scanner 1
    ''' group so the field is Nothing again.
    ''' </summary>
    Private Shared Function OpenScanner1HoneyWellPort(ByVal objExternalDeviceRec As cExternalDevicesRec, ByRef szError As String) As Boolean
        Dim bOK As Boolean = False

        If (m_objHoneyWellScanner1 Is Nothing) Then
            m_objHoneyWellScanner1 = New HoneywellDriver.cHoneywellDriver

            bOK = m_objHoneyWellScanner1.InitScanner()

            If Not bOK Then
                CloseScanner1Ports(False)
            End If
        End If

        Return bOK
    End Function

    ''' <summary>
    ''' Scanner 2 form of OpenScanner1HoneyWellPort.
    ''' </summary>
    Private Shared Function OpenScanner2HoneyWellPort(ByVal objExternalDeviceRec As cExternalDevicesRec, ByRef szError As String) As Boolean
        Dim bOK As Boolean = False

        If (m_objHoneyWellScanner2 Is Nothing) Then
            m_objHoneyWellScanner2 = New HoneywellDriver.cHoneywellDriver

            bOK = m_objHoneyWellScanner2.InitScanner()

            If Not bOK Then
                CloseScanner2Ports(False)
            End If
        End If

        Return bOK
    End Function

    ''' <summary>
    ''' Same checks as OpenMagSwipeSerialPort, then InitPortFromRec and Scanner1SerialReadThread. A
    ''' failed open closes the scanner 1 group so its serial field is Nothing again.
    ''' </summary>
    Private Shared Function OpenScanner1SerialPort(ByVal objExternalDeviceRec As cExternalDevicesRec, ByRef szError As String) As Boolean
        Dim bOK As Boolean = False

        If szError Is Nothing Then
            szError = String.Empty
        Else
            szError = String.Empty
        End If

        If objExternalDeviceRec.m_iComPort < 1 Then
            szError = "No Comm Port Selected"
            Return False
        ElseIf objExternalDeviceRec.m_iBaudRate < 1200 Then
            szError = "No Baud Rate Selected"
            Return False
        End If

        If (m_objScanner1SerialPort Is Nothing) Then
            bOK = InitPortFromRec(m_objScanner1SerialPort, objExternalDeviceRec, szError)

            If Not bOK Then
                CloseScanner1Ports(False)
            Else
                If m_objScanner1Data.m_objThread Is Nothing Then
                    m_objScanner1Data.m_objThread = New Threading.Thread(AddressOf Scanner1SerialReadThread)
                    m_objScanner1Data.m_objThread.Name = "Scanner1SerialReadThread"
                    m_objScanner1Data.m_objThread.Start()
                End If
            End If
        End If

        Return bOK
    End Function

    ''' <summary>
    ''' Scanner 2 form of OpenScanner1SerialPort.
    ''' </summary>
    Private Shared Function OpenScanner2SerialPort(ByVal objExternalDeviceRec As cExternalDevicesRec, ByRef szError As String) As Boolean
        Dim bOK As Boolean = False

        If szError Is Nothing Then
            szError = String.Empty
        Else
            szError = String.Empty
        End If

        If objExternalDeviceRec.m_iComPort < 1 Then
            szError = "No Comm Port Selected"
            Return False
        ElseIf objExternalDeviceRec.m_iBaudRate < 1200 Then
            szError = "No Baud Rate Selected"
            Return False
        End If

        If (m_objScanner2SerialPort Is Nothing) Then
            bOK = InitPortFromRec(m_objScanner2SerialPort, objExternalDeviceRec, szError)

            If Not bOK Then
                CloseScanner2Ports(False)
            Else
                If m_objScanner2Data.m_objThread Is Nothing Then
                    m_objScanner2Data.m_objThread = New Threading.Thread(AddressOf Scanner2SerialReadThread)
                    m_objScanner2Data.m_objThread.Name = "Scanner2SerialReadThread"
                    m_objScanner2Data.m_objThread.Start()
                End If
            End If
        End If

        Return bOK
    End Function

    ''' <summary>
    ''' Open calls this for every proximity mode except Disabled, Keyboard and Hidkeys. It creates
    ''' cProximityReaders and calls OpenReader with the app path and record. A Nothing result, or
    ''' one with m_bError, counts as failure and closes the reader. Cards then arrive through
    ''' OnCardRead.
    ''' </summary>
    Private Shared Function OpenProximityPort(ByVal objExternalDeviceRec As cExternalDevicesRec, ByRef szError As String) As Boolean
        Dim bOK As Boolean = False

        If szError Is Nothing Then
            szError = String.Empty
        Else
            szError = String.Empty
        End If

        If (m_objProximityReader Is Nothing) Then
            Dim objResult As cProximityReaders.cConnectResult = Nothing

            ' With a Disabled mode no reader is created and objResult stays Nothing, so the method
            ' returns False with an empty error.
            If objExternalDeviceRec.m_eCommsMode <> eCommsMode.Disabled Then
                m_objProximityReader = New cProximityReaders
                objResult = m_objProximityReader.OpenReader(m_szAppPath, objExternalDeviceRec)
            End If

            If (Not objResult Is Nothing) Then
                If (objResult.m_bError) Then
                    szError = objResult.m_szError
                Else
                    bOK = True
                End If
            Else
                bOK = False
            End If

            If Not bOK Then
                CloseProximityPorts(False)
            End If
        End If

        Return bOK
    End Function

    ''' <summary>
    ''' Dallas form of the serial open: the same checks as the other serial helpers, then
    ''' InitPortFromRec and DallasSerialReadThread, or CloseDallasPorts on failure.
    ''' </summary>
    Private Shared Function OpenDallasSerialPort(ByVal objExternalDeviceRec As cExternalDevicesRec, ByRef szError As String) As Boolean
        Dim bOK As Boolean = False

        If szError Is Nothing Then
            szError = String.Empty
        Else
            szError = String.Empty
        End If

        If objExternalDeviceRec.m_iComPort < 1 Then
            szError = "No Comm Port Selected"
            Return False
        ElseIf objExternalDeviceRec.m_iBaudRate < 1200 Then
            szError = "No Baud Rate Selected"
            Return False
        End If

        If (m_objDallasSerialPort Is Nothing) Then
            bOK = InitPortFromRec(m_objDallasSerialPort, objExternalDeviceRec, szError)

            If Not bOK Then
                CloseDallasPorts(False)
            Else
                If m_objDallasData.m_objThread Is Nothing Then
                    m_objDallasData.m_objThread = New Threading.Thread(AddressOf DallasSerialReadThread)
                    m_objDallasData.m_objThread.Name = "DallasSerialReadThread"
                    m_objDallasData.m_objThread.Start()
                End If
            End If
        End If

        Return bOK
    End Function

    ''' <summary>
    ''' Empties the Dallas serial receive buffer. It waits 200 ms so bytes still arriving can land,
    ''' then reads and discards whatever BytesToRead reports. A Nothing or closed port is left
    ''' alone, and errors are ignored. The read thread calls it at start and after each packet, so
    ''' each call blocks that thread for at least 200 ms.
    ''' </summary>
    Private Shared Sub FlushDallasSerialBuffer()
        If (Not m_objDallasSerialPort Is Nothing) AndAlso (m_objDallasSerialPort.IsOpen) Then
            Dim iBytesToRead As Integer
            Dim arrBytes As Byte()

            System.Threading.Thread.Sleep(200)

            Try
                iBytesToRead = m_objDallasSerialPort.BytesToRead
            Catch ex As Exception
                iBytesToRead = -1
            End Try

            If iBytesToRead > 0 Then
                ReDim arrBytes(iBytesToRead - 1)

                Try
                    m_objDallasSerialPort.Read(arrBytes, 0, arrBytes.Length)
                Catch ex As Exception
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same discard as FlushDallasSerialBuffer for the MSR serial port.
    ''' </summary>
    Private Shared Sub FlushMagSwipeSerialBuffer()
        If (Not m_objMagSwipeSerialPort Is Nothing) AndAlso (m_objMagSwipeSerialPort.IsOpen) Then
            Dim iBytesToRead As Integer
            Dim arrBytes As Byte()

            System.Threading.Thread.Sleep(200)

            Try
                iBytesToRead = m_objMagSwipeSerialPort.BytesToRead
            Catch ex As Exception
                iBytesToRead = -1
            End Try

            If iBytesToRead > 0 Then
                ReDim arrBytes(iBytesToRead - 1)

                Try
                    m_objMagSwipeSerialPort.Read(arrBytes, 0, arrBytes.Length)
                Catch ex As Exception
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same discard for the scanner 1 serial port.
    ''' </summary>
    Private Shared Sub FlushScanner1SerialBuffer()
        If (Not m_objScanner1SerialPort Is Nothing) AndAlso (m_objScanner1SerialPort.IsOpen) Then
            Dim iBytesToRead As Integer
            Dim arrBytes As Byte()

            System.Threading.Thread.Sleep(200)

            Try
                iBytesToRead = m_objScanner1SerialPort.BytesToRead
            Catch ex As Exception
                iBytesToRead = -1
            End Try

            If iBytesToRead > 0 Then
                ReDim arrBytes(iBytesToRead - 1)

                Try
                    m_objScanner1SerialPort.Read(arrBytes, 0, arrBytes.Length)
                Catch ex As Exception
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same discard for the scanner 2 serial port.
    ''' </summary>
    Private Shared Sub FlushScanner2SerialBuffer()
        If (Not m_objScanner2SerialPort Is Nothing) AndAlso (m_objScanner2SerialPort.IsOpen) Then
            Dim iBytesToRead As Integer
            Dim arrBytes As Byte()

            System.Threading.Thread.Sleep(200)

            Try
                iBytesToRead = m_objScanner2SerialPort.BytesToRead
            Catch ex As Exception
                iBytesToRead = -1
            End Try

            If iBytesToRead > 0 Then
                ReDim arrBytes(iBytesToRead - 1)

                Try
                    m_objScanner2SerialPort.Read(arrBytes, 0, arrBytes.Length)
                Catch ex As Exception
                End Try
            End If
        End If
    End Sub

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Shuts down the MSR group. The MICROS_WS6 comms object is closed first, which also makes its
    ''' read thread leave its loop. Then the thread is asked to stop with eAbort and aborted through
    ''' cUtilities.ThreadAbort. Unless bAppExit is set, the method waits up to 10.5 s (21 sleeps of
    ''' 500 ms) for eNOTRunning. Only after that are the serial, USB, UPX500 and Zonal objects
    ''' closed and set to Nothing.
    ''' </summary>
    Private Shared Sub CloseMagSwipePorts(ByVal bAppExit As Boolean)

        If (Not m_objMicrosComms Is Nothing) Then
            m_objMicrosComms.Close()
            m_objMicrosComms = Nothing
        End If

        ' The thread is not asked to stop if it already reports eNOTRunning, so a thread that
        ' ended by itself keeps that state.
        If (m_objMSRData.m_eThreadState <> cDeviceStream.eThreadState.eNOTRunning) Then
            m_objMSRData.m_eThreadState = cDeviceStream.eThreadState.eAbort
        End If

        If Not m_objMSRData.m_objThread Is Nothing Then
            cUtilities.ThreadAbort(m_objMSRData.m_objThread)

            Dim iRetry As Integer = 0

            ' On application exit the wait is skipped so shutdown is not held up. The thread
            ' reference is dropped either way.
            If Not bAppExit Then

                Do While (m_objMSRData.m_eThreadState <> cDeviceStream.eThreadState.eNOTRunning)
                    System.Threading.Thread.Sleep(500)
                    iRetry += 1
                    If iRetry > 20 Then
                        Exit Do
                    End If
                Loop
            End If

            m_objMSRData.m_objThread = Nothing
        Else
            ' No thread was ever started, as in Keyboard or Verifone mode, so only the state is
            ' reset.
            m_objMSRData.m_eThreadState = cDeviceStream.eThreadState.eNOTRunning
        End If

        ' CloseSerialPort sets the field to Nothing through ByRef, which the serial open helpers
        ' need before they will open again.
        CloseSerialPort(m_objMagSwipeSerialPort)

        If Not m_objMagSwipeUSBPort Is Nothing Then

            If (m_objMagSwipeUSBPort.IsOpen) Then
                Try
                    m_objMagSwipeUSBPort.ClosePort()
                Catch ex As Exception
                End Try
            End If

            m_objMagSwipeUSBPort = Nothing
        End If

        If (Not m_objSharpUPX500Msr Is Nothing) Then
            Try
                m_objSharpUPX500Msr.Close()
            Catch ex As Exception
            End Try
            m_objSharpUPX500Msr = Nothing
        End If

        If (Not m_objZonalMSR Is Nothing) Then
            Try
                m_objZonalMSR.Close()
            Catch ex As Exception
            End Try
            m_objZonalMSR = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Same stop-and-wait sequence as CloseMagSwipePorts for scanner 1. Then it closes the
    ''' cHoneywellDriver scanner, the USB port and the serial port, and sets each field to Nothing.
    ''' </summary>
    Private Shared Sub CloseScanner1Ports(ByVal bAppExit As Boolean)

        If (m_objScanner1Data.m_eThreadState <> cDeviceStream.eThreadState.eNOTRunning) Then
            m_objScanner1Data.m_eThreadState = cDeviceStream.eThreadState.eAbort
        End If

        If Not m_objScanner1Data.m_objThread Is Nothing Then
            cUtilities.ThreadAbort(m_objScanner1Data.m_objThread)

            Dim iRetry As Integer = 0

            If Not bAppExit Then

                Do While (m_objScanner1Data.m_eThreadState <> cDeviceStream.eThreadState.eNOTRunning)
                    System.Threading.Thread.Sleep(500)
                    iRetry += 1
                    If iRetry > 20 Then
                        Exit Do
                    End If
                Loop
            End If

            m_objScanner1Data.m_objThread = Nothing
        Else
            m_objScanner1Data.m_eThreadState = cDeviceStream.eThreadState.eNOTRunning
        End If

        If (Not m_objHoneyWellScanner1 Is Nothing) Then
            m_objHoneyWellScanner1.CloseScanner()
            m_objHoneyWellScanner1 = Nothing
        End If

        If (Not m_objScanner1USBPort Is Nothing) Then
            m_objScanner1USBPort.ClosePort()
            m_objScanner1USBPort = Nothing
        End If

        CloseSerialPort(m_objScanner1SerialPort)
    End Sub

    ''' <summary>
    ''' Closes the port if it is open, disposes it and sets the caller's field to Nothing through
    ''' ByRef. Close and Dispose errors are swallowed so the field is always cleared.
    ''' </summary>
    Private Shared Sub CloseSerialPort(ByRef objPort As cSerialPortEx)

        If Not objPort Is Nothing Then
            If objPort.IsOpen Then
                Try
                    objPort.Close()
                Catch ex As Exception
                End Try
            End If

            Try
                objPort.Dispose()
            Catch ex As Exception
            End Try

            objPort = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Scanner 2 form of CloseScanner1Ports.
    ''' </summary>
    Private Shared Sub CloseScanner2Ports(ByVal bAppExit As Boolean)

        If (m_objScanner2Data.m_eThreadState <> cDeviceStream.eThreadState.eNOTRunning) Then
            m_objScanner2Data.m_eThreadState = cDeviceStream.eThreadState.eAbort
        End If

        If Not m_objScanner2Data.m_objThread Is Nothing Then
            cUtilities.ThreadAbort(m_objScanner2Data.m_objThread)

            Dim iRetry As Integer = 0

            If Not bAppExit Then

                Do While (m_objScanner2Data.m_eThreadState <> cDeviceStream.eThreadState.eNOTRunning)
                    System.Threading.Thread.Sleep(500)
                    iRetry += 1
                    If iRetry > 20 Then
                        Exit Do
                    End If
                Loop
            End If

            m_objScanner2Data.m_objThread = Nothing
        Else
            m_objScanner2Data.m_eThreadState = cDeviceStream.eThreadState.eNOTRunning
        End If

        If (Not m_objHoneyWellScanner2 Is Nothing) Then
            m_objHoneyWellScanner2.CloseScanner()
            m_objHoneyWellScanner2 = Nothing
        End If

        If (Not m_objScanner2USBPort Is Nothing) Then
            m_objScanner2USBPort.ClosePort()
            m_objScanner2USBPort = Nothing
        End If

        CloseSerialPort(m_objScanner2SerialPort)
    End Sub

    ''' <summary>
    ''' Stop-and-wait sequence for the Dallas thread, then it closes the TIMEX, USB and serial
    ''' objects. The UPX500 and UPV5500 modes keep no port object, so for them stopping the thread
    ''' is the whole shutdown.
    ''' </summary>
    Private Shared Sub CloseDallasPorts(ByVal bAppExit As Boolean)

        If (m_objDallasData.m_eThreadState <> cDeviceStream.eThreadState.eNOTRunning) Then
            m_objDallasData.m_eThreadState = cDeviceStream.eThreadState.eAbort
        End If

        If Not m_objDallasData.m_objThread Is Nothing Then
            cUtilities.ThreadAbort(m_objDallasData.m_objThread)

            Dim iRetry As Integer = 0

            If Not bAppExit Then

                Do While (m_objDallasData.m_eThreadState <> cDeviceStream.eThreadState.eNOTRunning)
                    System.Threading.Thread.Sleep(500)
                    iRetry += 1
                    If iRetry > 20 Then
                        Exit Do
                    End If
                Loop
            End If

            m_objDallasData.m_objThread = Nothing
        Else
            m_objDallasData.m_eThreadState = cDeviceStream.eThreadState.eNOTRunning
        End If

        If (Not m_objTmxPort Is Nothing) Then

            cLog.Log(m_szAppPath, cLog.eLogType.Timex, "In Close Dallas Ports Tmx")

            m_objTmxPort.ClosePort()
            m_objTmxPort = Nothing
        End If

        If (Not m_objDallasUSBPort Is Nothing) Then
            m_objDallasUSBPort.ClosePort()
            m_objDallasUSBPort = Nothing
        End If

        CloseSerialPort(m_objDallasSerialPort)
    End Sub

    ''' <summary>
    ''' The proximity reader has no polling thread here, so closing the reader and clearing the
    ''' field is all that is done; bAppExit is not used.
    ''' </summary>
    Private Shared Sub CloseProximityPorts(ByVal bAppExit As Boolean)
        If (Not m_objProximityReader Is Nothing) Then
            m_objProximityReader.CloseReader()
            m_objProximityReader = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Makes objInstance the current receiver of device input. Every registered instance that is
    ''' still open is closed first, so only one handles input at a time. The new instance stores the
    ''' previous current GUID, receives each group's comms mode, is registered and opened. A Nothing
    ''' or already registered instance is ignored.
    ''' </summary>
    Public Shared Sub OpenInstance(ByVal objThisEcr As cECRRec, ByVal objCallingForm As Form, ByVal objInstance As cKeyboardInstance, ByVal bSupportVerifone As Boolean)
        If objInstance Is Nothing Then
            Exit Sub
        End If

        ' Opening an instance that is already registered would close it below and then stop, so
        ' the method stops here instead.
        If m_arrInstances.ContainsKey(objInstance.InstanceGUID) Then
            Exit Sub
        End If

        ' prevent more than 1 Handles Keyboard
        Dim objK2 As cKeyboardInstance
        Dim iCloseCount As Integer = 0
        objK2 = Nothing

        If (m_arrInstances.Count > 0) Then
            Dim objEnum As System.Collections.IDictionaryEnumerator

            objEnum = m_arrInstances.GetEnumerator
            Do While objEnum.MoveNext()
                Dim entry As DictionaryEntry = CType(objEnum.Current, DictionaryEntry)
                objK2 = CType(entry.Value, cKeyboardInstance)

                ' Closed instances stay in m_arrInstances, which lets CloseInstance reopen one of
                ' them later.
                If Not objK2.InstanceClosed Then
                    objK2.CloseInstance()
                    iCloseCount += 1
                End If
            Loop
        End If

        If m_arrInstances.ContainsKey(objInstance.InstanceGUID) Then
            Exit Sub
        End If

        ' BaseForm must be set before OpenInstance runs. In Hidkeys mode the raw keyboard opens on
        ' its Handle, and the Safe* raisers marshal through it.
        objInstance.BaseForm = objCallingForm
        ' Builds the chain: when this instance is closed, CloseInstance reopens the instance whose
        ' GUID is stored here.
        objInstance.PreviousInstanceGUID = m_szThisGUIDInstance
        objInstance.Scanner1CommsMode = m_objScanner1Data.m_objExternalDeviceRec.m_eCommsMode
        objInstance.Scanner2CommsMode = m_objScanner2Data.m_objExternalDeviceRec.m_eCommsMode
        objInstance.DallasCommsMode = m_objDallasData.m_objExternalDeviceRec.m_eCommsMode
        objInstance.ProximityCommsMode = m_objProximityData.m_objExternalDeviceRec.m_eCommsMode
        objInstance.ProximityReadCardSerialAsHex = m_objProximityData.m_objExternalDeviceRec.m_bCardTagAsHex
        objInstance.MSRCommsMode = m_objMSRData.m_objExternalDeviceRec.m_eCommsMode
        objInstance.InstanceOpened = True
        objInstance.SupportVerifone = bSupportVerifone

        ' Hashtable.Add throws on a duplicate key; the ContainsKey checks above rule that out.
        m_arrInstances.Add(objInstance.InstanceGUID, objInstance)

        ' From here on, Instance_OnPacketRecieved delivers reader packets to this instance.
        m_szThisGUIDInstance = objInstance.InstanceGUID
        objInstance.OpenInstance()
    End Sub

    ''' <summary>
    ''' True when any of the five groups has a comms mode other than Disabled. It reads the records
    ''' Open last applied, so before the first Open it reflects the freshly constructed records.
    ''' </summary>
    Public Shared Function HasAnyDeviceComms() As Boolean
        If m_objScanner1Data.m_objExternalDeviceRec.m_eCommsMode <> eCommsMode.Disabled Then
            Return True
        End If

        If m_objScanner2Data.m_objExternalDeviceRec.m_eCommsMode <> eCommsMode.Disabled Then
            Return True
        End If

        If m_objDallasData.m_objExternalDeviceRec.m_eCommsMode <> eCommsMode.Disabled Then
            Return True
        End If

        If m_objMSRData.m_objExternalDeviceRec.m_eCommsMode <> eCommsMode.Disabled Then
            Return True
        End If

        If m_objProximityData.m_objExternalDeviceRec.m_eCommsMode <> eCommsMode.Disabled Then
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Closes objInstance, removes it from the registry and hands input back to its predecessor.
    ''' The predecessor is found by scanning m_arrInstances for a closed instance whose GUID equals
    ''' PreviousInstanceGUID; that instance is reopened and becomes current. If none matches,
    ''' m_szThisGUIDInstance is left unchanged.
    ''' </summary>
    Public Shared Sub CloseInstance(ByVal objInstance As cKeyboardInstance)
        Dim objK As cKeyboardInstance = Nothing
        Dim szPreviousGUID As String = String.Empty

        If objInstance Is Nothing Then
            Exit Sub
        End If

        objInstance.CloseInstance()

        If m_arrInstances.ContainsKey(objInstance.InstanceGUID) Then
            m_arrInstances.Remove(objInstance.InstanceGUID)
        Else
            ' An unregistered instance that was never opened through OpenInstance stops here. One
            ' that was opened still goes on to look for its predecessor.
            If Not objInstance.InstanceOpened Then
                Exit Sub
            End If
        End If

        szPreviousGUID = objInstance.PreviousInstanceGUID

        ' Example: A is opened, then B, so B.PreviousInstanceGUID is A's GUID. Closing B removes
        ' B, finds A closed with that GUID, reopens A and makes it current.
        If szPreviousGUID.Length = 0 Then
            If m_arrInstances.Count = 0 Then
                Exit Sub
            End If
        End If

        Dim objEnum As System.Collections.IDictionaryEnumerator

        objEnum = m_arrInstances.GetEnumerator
        Do While objEnum.MoveNext()
            Dim entry As DictionaryEntry = CType(objEnum.Current, DictionaryEntry)
            objK = CType(entry.Value, cKeyboardInstance)

            ' Only closed instances are candidates, so an instance that is already open is never
            ' opened a second time here.
            If (objK.InstanceClosed) Then
                If (objK.InstanceGUID = szPreviousGUID) Then
                    objK.OpenInstance()
                    m_szThisGUIDInstance = objK.InstanceGUID
                    Exit Sub
                End If
            End If
        Loop
    End Sub


    ''' <summary>
    ''' Loads the five device records. For each group whose stored record IsDifferent from the new
    ''' one, it closes the group, copies the new record, opens by comms mode and copies the mode
    ''' onto every registered instance. Unchanged groups keep running and report an empty error.
    ''' m_szAppPath is set first because the helpers and threads log with it.
    ''' </summary>
    Public Shared Function Open(ByVal szAppPath As String) As cOpenPortsResult
        Dim objEd As New cExternalDevices
        Dim objDeviceRec0 As cExternalDevicesRec = objEd.GetDeviceRec(cExternalDevicesRec.eDeviceType.Dallas)
        Dim objDeviceRec1 As cExternalDevicesRec = objEd.GetDeviceRec(cExternalDevicesRec.eDeviceType.Scanner2)
        Dim objDeviceRec2 As cExternalDevicesRec = objEd.GetDeviceRec(cExternalDevicesRec.eDeviceType.MagSwipe)
        Dim objDeviceRec3 As cExternalDevicesRec = objEd.GetDeviceRec(cExternalDevicesRec.eDeviceType.Scanner)
        Dim objDeviceRec4 As cExternalDevicesRec = objEd.GetDeviceRec(cExternalDevicesRec.eDeviceType.Proximity)
        Dim objOpenResult As New cOpenPortsResult

        m_szAppPath = szAppPath

        ' objDeviceRec3 holds the Scanner record and configures scanner 1; objDeviceRec1 holds
        ' Scanner2 and configures scanner 2.
        If m_objScanner1Data.m_objExternalDeviceRec.IsDifferent(objDeviceRec3) Then
            CloseScanner1Ports(False)
            m_objScanner1Data.m_objExternalDeviceRec.CopyFromRec(objDeviceRec3)

            Select Case m_objScanner1Data.m_objExternalDeviceRec.m_eCommsMode
                Case eCommsMode.RS232
                    m_objScanner1Data.m_bPortOpened = OpenScanner1SerialPort(m_objScanner1Data.m_objExternalDeviceRec, m_objScanner1Data.m_szOpenError)
                Case eCommsMode.Keyboard
                    ' Keyboard mode needs no port: input arrives as key presses passed to AddData
                    ' on the instance, so the group counts as opened.
                    m_objScanner1Data.m_bPortOpened = True
                Case eCommsMode.HoneyWell
                    m_objScanner1Data.m_bPortOpened = OpenScanner1HoneyWellPort(m_objScanner1Data.m_objExternalDeviceRec, m_objScanner1Data.m_szOpenError)
                Case eCommsMode.OPOS
                    m_objScanner1Data.m_bPortOpened = OpenScanner1OPOSPort(m_objScanner1Data.m_objExternalDeviceRec, m_objScanner1Data.m_szOpenError)
                Case eCommsMode.Disabled
                    m_objScanner1Data.m_bPortOpened = False
                Case eCommsMode.HID
                    m_objScanner1Data.m_bPortOpened = OpenHIDScanner1USBPort(szAppPath, m_objScanner1Data.m_objExternalDeviceRec, m_objScanner1Data.m_szOpenError)
                Case Else
                    m_objScanner1Data.m_bPortOpened = False
            End Select

            ' The error copied here is the group's m_szOpenError, which the helper above filled
            ' ByRef.
            If Not m_objScanner1Data.m_bPortOpened Then
                objOpenResult.m_szScanner1OpenError = m_objScanner1Data.m_szOpenError
            Else
                objOpenResult.m_szScanner1OpenError = String.Empty
            End If

            ' Each instance keeps its own copy of the comms modes in its cKeyboardWedge, so every
            ' registered instance is updated after a change, closed ones included.
            Dim objEnum2 As System.Collections.IDictionaryEnumerator
            objEnum2 = m_arrInstances.GetEnumerator
            Do While objEnum2.MoveNext()
                Dim entry2 As DictionaryEntry = CType(objEnum2.Current, DictionaryEntry)
                CType(entry2.Value, cKeyboardInstance).Scanner1CommsMode = m_objScanner1Data.m_objExternalDeviceRec.m_eCommsMode
            Loop
        End If

        ' Scanner 2 goes through the same close, copy, open and propagate steps with its own
        ' helpers.
        If m_objScanner2Data.m_objExternalDeviceRec.IsDifferent(objDeviceRec1) Then
            CloseScanner2Ports(False)
            m_objScanner2Data.m_objExternalDeviceRec.CopyFromRec(objDeviceRec1)

            Select Case m_objScanner2Data.m_objExternalDeviceRec.m_eCommsMode
                Case eCommsMode.RS232
                    m_objScanner2Data.m_bPortOpened = OpenScanner2SerialPort(m_objScanner2Data.m_objExternalDeviceRec, m_objScanner2Data.m_szOpenError)
                Case eCommsMode.Keyboard
                    m_objScanner2Data.m_bPortOpened = True
                Case eCommsMode.HoneyWell
                    m_objScanner2Data.m_bPortOpened = OpenScanner2HoneyWellPort(m_objScanner2Data.m_objExternalDeviceRec, m_objScanner2Data.m_szOpenError)
                Case eCommsMode.OPOS
                    m_objScanner2Data.m_bPortOpened = OpenScanner2OPOSPort(m_objScanner2Data.m_objExternalDeviceRec, m_objScanner2Data.m_szOpenError)
                Case eCommsMode.Disabled
                    m_objScanner2Data.m_bPortOpened = False
                Case eCommsMode.HID
                    m_objScanner2Data.m_bPortOpened = OpenHIDScanner2USBPort(szAppPath, m_objScanner2Data.m_objExternalDeviceRec, m_objScanner2Data.m_szOpenError)
                Case Else
                    m_objScanner2Data.m_bPortOpened = False
            End Select

            If Not m_objScanner2Data.m_bPortOpened Then
                objOpenResult.m_szScanner2OpenError = m_objScanner2Data.m_szOpenError
            Else
                objOpenResult.m_szScanner2OpenError = String.Empty
            End If

            Dim objEnum2 As System.Collections.IDictionaryEnumerator
            objEnum2 = m_arrInstances.GetEnumerator
            Do While objEnum2.MoveNext()
                Dim entry2 As DictionaryEntry = CType(objEnum2.Current, DictionaryEntry)
                CType(entry2.Value, cKeyboardInstance).Scanner2CommsMode = m_objScanner2Data.m_objExternalDeviceRec.m_eCommsMode
            Loop
        End If

        ' MSR group. Unlike the scanners it supports UPX500, Verifone, Zonal_700u_RS232 and
        ' MICROS_WS6 as well.
        If m_objMSRData.m_objExternalDeviceRec.IsDifferent(objDeviceRec2) Then
            CloseMagSwipePorts(False)
            m_objMSRData.m_objExternalDeviceRec.CopyFromRec(objDeviceRec2)

            Select Case m_objMSRData.m_objExternalDeviceRec.m_eCommsMode
                Case eCommsMode.UPX500
                    ' UPX500 here drives the cSharpX500MagReader MSR object; the Dallas group's
                    ' UPX500 mode uses the native clerk-key call instead.
                    m_objMSRData.m_bPortOpened = OpenUPX500Msr(m_objMSRData.m_szOpenError)
                Case eCommsMode.RS232
                    m_objMSRData.m_bPortOpened = OpenMagSwipeSerialPort(m_objMSRData.m_objExternalDeviceRec, m_objMSRData.m_szOpenError)
                Case eCommsMode.OPOS
                    m_objMSRData.m_bPortOpened = OpenMagSwipeOPOSPort(m_objMSRData.m_objExternalDeviceRec, m_objMSRData.m_szOpenError)
                Case eCommsMode.Keyboard
                    m_objMSRData.m_bPortOpened = True
                Case eCommsMode.HID
                    m_objMSRData.m_bPortOpened = OpenHIDMagSwipeUSBPort(szAppPath, m_objMSRData.m_objExternalDeviceRec, m_objMSRData.m_szOpenError)
                Case eCommsMode.Verifone
                    m_objMSRData.m_bPortOpened = OpenMagSwipeVerifonePort(m_objMSRData.m_objExternalDeviceRec, m_objMSRData.m_szOpenError)
                Case eCommsMode.Disabled
                    m_objMSRData.m_bPortOpened = False
                Case eCommsMode.Zonal_700u_RS232
                    m_objMSRData.m_bPortOpened = OpenZonali700oMSR(m_objMSRData.m_szOpenError)
                Case eCommsMode.MICROS_WS6
                    m_objMSRData.m_bPortOpened = OpenMicrosWS6MSR(m_objMSRData.m_szOpenError)
                Case Else
                    m_objMSRData.m_bPortOpened = False
            End Select

            If Not m_objMSRData.m_bPortOpened Then
                objOpenResult.m_szMSROpenError = m_objMSRData.m_szOpenError
            Else
                objOpenResult.m_szMSROpenError = String.Empty
            End If

            Dim objEnum As System.Collections.IDictionaryEnumerator
            objEnum = m_arrInstances.GetEnumerator
            Do While objEnum.MoveNext()
                Dim entry As DictionaryEntry = CType(objEnum.Current, DictionaryEntry)
                CType(entry.Value, cKeyboardInstance).MSRCommsMode = m_objMSRData.m_objExternalDeviceRec.m_eCommsMode
            Loop
        End If

        ' Dallas group. TIMEX returns a cTimex result instead of a Boolean, so that case sets both
        ' the flag and the error itself.
        If m_objDallasData.m_objExternalDeviceRec.IsDifferent(objDeviceRec0) Then
            CloseDallasPorts(False)
            m_objDallasData.m_objExternalDeviceRec.CopyFromRec(objDeviceRec0)

            Dim objOpenRes As cTimex.cOpenPortResult

            Select Case m_objDallasData.m_objExternalDeviceRec.m_eCommsMode
                Case eCommsMode.Disabled
                    m_objDallasData.m_bPortOpened = False
                Case eCommsMode.TIMEX
                    ' OpenTmxPort's error flag and text become the group's open state.
                    objOpenRes = OpenTmxPort()
                    m_objDallasData.m_bPortOpened = Not objOpenRes.m_bError
                    m_objDallasData.m_szOpenError = objOpenRes.m_szError
                Case eCommsMode.UPV5500
                    ' UPV5500 and UPX500 probe the reader once here and then leave polling to
                    ' their threads.
                    m_objDallasData.m_bPortOpened = OpenSharp_UPV5500_DallasReader(m_objDallasData.m_szOpenError)
                Case eCommsMode.UPX500
                    m_objDallasData.m_bPortOpened = OpenSharp_UPX500_DallasReader(m_objDallasData.m_szOpenError)
                Case eCommsMode.Keyboard
                    m_objDallasData.m_bPortOpened = True
                Case eCommsMode.RS232
                    m_objDallasData.m_bPortOpened = OpenDallasSerialPort(m_objDallasData.m_objExternalDeviceRec, m_objDallasData.m_szOpenError)
                Case eCommsMode.HID
                    m_objDallasData.m_bPortOpened = OpenHIDDallasUSBPort(szAppPath, m_objDallasData.m_objExternalDeviceRec, m_objDallasData.m_szOpenError)
                Case Else
                    m_objDallasData.m_bPortOpened = False
            End Select

            If Not m_objDallasData.m_bPortOpened Then
                objOpenResult.m_szDallasOpenError = m_objDallasData.m_szOpenError
            Else
                objOpenResult.m_szDallasOpenError = String.Empty
            End If

            Dim objEnum As System.Collections.IDictionaryEnumerator

            objEnum = m_arrInstances.GetEnumerator
            Do While objEnum.MoveNext()
                Dim entry As DictionaryEntry = CType(objEnum.Current, DictionaryEntry)
                CType(entry.Value, cKeyboardInstance).DallasCommsMode = m_objDallasData.m_objExternalDeviceRec.m_eCommsMode
            Loop
        End If

        If m_objProximityData.m_objExternalDeviceRec.IsDifferent(objDeviceRec4) Then
            CloseProximityPorts(False)
            m_objProximityData.m_objExternalDeviceRec.CopyFromRec(objDeviceRec4)

            Select Case m_objProximityData.m_objExternalDeviceRec.m_eCommsMode
                Case eCommsMode.Disabled
                    m_objProximityData.m_bPortOpened = False
                Case eCommsMode.Keyboard
                    m_objProximityData.m_bPortOpened = True
                ' Hidkeys needs no port here. cKeyboardInstance.OpenInstance registers
                ' raw-keyboard filters for this mode instead.
                Case eCommsMode.Hidkeys
                    m_objProximityData.m_bPortOpened = True

                ' Every other mode, including ones not listed, goes to OpenProximityPort, which
                ' passes the record to cProximityReaders.
                Case Else
                    m_objProximityData.m_bPortOpened = OpenProximityPort(m_objProximityData.m_objExternalDeviceRec, m_objProximityData.m_szOpenError)

            End Select

            If Not m_objProximityData.m_bPortOpened Then
                objOpenResult.m_szProximityOpenError = m_objProximityData.m_szOpenError
            Else
                objOpenResult.m_szProximityOpenError = String.Empty
            End If

            Dim objEnum As System.Collections.IDictionaryEnumerator

            objEnum = m_arrInstances.GetEnumerator
            Do While objEnum.MoveNext()
                Dim entry As DictionaryEntry = CType(objEnum.Current, DictionaryEntry)
                CType(entry.Value, cKeyboardInstance).ProximityCommsMode = m_objProximityData.m_objExternalDeviceRec.m_eCommsMode
            Loop
        End If

        Return objOpenResult
    End Function

    ''' <summary>
    ''' Closes every device group, then closes and forgets all instances. With bAppExit True the
    ''' close methods skip their wait for polling threads. m_szThisGUIDInstance is not cleared, but
    ''' with the registry empty Instance_OnPacketRecieved drops any late packet.
    ''' </summary>
    Public Shared Sub Close(ByVal bAppExit As Boolean)
        CloseMagSwipePorts(bAppExit)
        CloseDallasPorts(bAppExit)
        CloseScanner1Ports(bAppExit)
        CloseScanner2Ports(bAppExit)
        CloseProximityPorts(bAppExit)

        Dim objEnum As System.Collections.IDictionaryEnumerator

        objEnum = m_arrInstances.GetEnumerator
        Do While objEnum.MoveNext()
            Dim entry As DictionaryEntry = CType(objEnum.Current, DictionaryEntry)
            CType(entry.Value, cKeyboardInstance).CloseInstance()
        Loop

        ' After Clear, CloseInstance finds no predecessor to reopen.
        m_arrInstances.Clear()
    End Sub

#End Region

#Region "Proximity Methods"

    ''' <summary>
    ''' Runs on whatever thread cProximityReaders raises OnCardRead on. The card text is sent as
    ''' track 1 of an eProximityTag packet, and the instance moves it to the form thread.
    ''' </summary>
    Private Shared Sub m_objProxReader_OnCardData(sender As Object, szCardData As String) Handles m_objProximityReader.OnCardRead
        Instance_OnPacketRecieved(cKeyboardWedge.ReaderTypes.eProximityTag, szCardData, String.Empty, String.Empty)
    End Sub
#End Region

    ''' <summary>
    ''' Per-group open errors returned by Open. An empty string means the group opened, or was left
    ''' unchanged because its record did not differ.
    ''' </summary>
    Public Class cOpenPortsResult
        Public m_szDallasOpenError As String = String.Empty
        Public m_szMSROpenError As String = String.Empty
        Public m_szScanner1OpenError As String = String.Empty
        Public m_szScanner2OpenError As String = String.Empty
        Public m_szProximityOpenError As String = String.Empty
    End Class

    ''' <summary>
    ''' Result of GetClerk. m_objClerk is Nothing when no clerk is found. m_szReturnString becomes
    ''' the ClerkID as text on success and otherwise stays "0". m_szError holds a message only on
    ''' failure.
    ''' </summary>
    Public Class cGetClerkResult
        Public m_objClerk As cClerkRec
        Public m_szError As String = String.Empty
        Public m_szReturnString As String = "0"
    End Class

    ''' <summary>
    ''' Receives device input for one form. A cKeyboardWedge parses key presses and streams into
    ''' packets, and a cRawKeyboardInput reads Hidkeys proximity tags from raw input messages. Both
    ''' feed OnPacketRecieved along with packets from the outer class's reader threads. Events
    ''' raised from another thread are re-raised on BaseForm's thread.
    ''' </summary>
    Public Class cKeyboardInstance
        Private m_szInstanceGUID As String = String.Empty
        Private m_szPreviousInstanceGUID As String = String.Empty
        Private m_bInstanceclosed As Boolean = False
        Private WithEvents m_objBaseForm As Form
        Private m_bInstanceOpened As Boolean = False
        Private m_bSupportVerifone As Boolean = False
        ''' <summary>
        ''' When True, OnPacketRecieved is not raised; the other events still are.
        ''' </summary>
        Private m_bSuspendEvents As Boolean = False

        Private WithEvents m_objKeyboardData As cKeyboardWedge
        Private WithEvents m_objRawKeyboard As cRawKeyboardInput

        ''' <summary>
        ''' Messages with this number are passed by WndProc to the raw keyboard reader, so the host
        ''' form has to call WndProc for Hidkeys input to arrive.
        ''' </summary>
        Private Const WM_INPUT As Integer = 255

#Region "Events"

        Public Event OnPacketRecieved(ByVal sender As Object, ByVal e As cKeyboardWedge.PacketRecievedEventArgs)
        Private Delegate Sub DelegateSafeRaiseEventOnPacketRecieved(ByVal sender As Object, ByVal e As cKeyboardWedge.PacketRecievedEventArgs)

        ''' <summary>
        ''' Reader threads call this. When the form needs invoking, the method calls itself through
        ''' Form.Invoke, which blocks the reader thread until the UI thread has run the handlers.
        ''' Exceptions from Invoke, including handler errors and a disposed form, are swallowed so
        ''' the reader thread continues. SuspendEvents is checked on the UI thread, when the event
        ''' is raised.
        ''' </summary>
        Public Sub SafeRaiseEventOnPacketRecieved(ByVal sender As Object, ByVal e As cKeyboardWedge.PacketRecievedEventArgs)
            If Not Me.BaseForm Is Nothing Then
                If Me.BaseForm.InvokeRequired Then
                    ' Make your delegate
                    Dim d As New DelegateSafeRaiseEventOnPacketRecieved(AddressOf SafeRaiseEventOnPacketRecieved)

                    Try
                        Me.BaseForm.Invoke(d, New Object() {sender, e})
                    Catch ex As Exception
                    End Try
                Else
                    If Not Me.SuspendEvents Then
                        RaiseEvent OnPacketRecieved(sender, e)
                    End If
                End If
            Else
                If Not Me.SuspendEvents Then
                    RaiseEvent OnPacketRecieved(sender, e)
                End If
            End If
        End Sub

#End Region

#Region "Property Set Get Methods"

        ''' <summary>
        ''' The comms-mode properties hold no state of their own; they read and write the wedge
        ''' created in the constructor.
        ''' </summary>
        Public Property MSRCommsMode() As eCommsMode
            Get
                Return m_objKeyboardData.MSRCommsMode
            End Get
            Set(ByVal value As eCommsMode)
                m_objKeyboardData.MSRCommsMode = value
            End Set
        End Property

        Public Property ProximityCommsMode() As eCommsMode
            Get
                Return m_objKeyboardData.ProximityCommsMode
            End Get
            Set(ByVal value As eCommsMode)
                m_objKeyboardData.ProximityCommsMode = value
            End Set
        End Property

        Public Property ProximityReadCardSerialAsHex() As Boolean
            Get
                Return m_objKeyboardData.ProximityReadCardSerialAsHex
            End Get
            Set(ByVal value As Boolean)
                m_objKeyboardData.ProximityReadCardSerialAsHex = value
            End Set
        End Property

        ''' <summary>
        ''' Mirrors the raw keyboard's key-down flag; AddData refuses key presses while it is True.
        ''' </summary>
        Public ReadOnly Property IsKeyDown As Boolean
            Get
                If Not m_objRawKeyboard Is Nothing Then
                    Return m_objRawKeyboard.m_IsKeyDown
                Else
                    Return False
                End If
            End Get
        End Property

        Public Property InstanceOpened() As Boolean
            Get
                Return m_bInstanceOpened
            End Get
            Set(ByVal value As Boolean)
                m_bInstanceOpened = value
            End Set
        End Property

        ''' <summary>
        ''' For the host form's window procedure. It returns True only when the raw keyboard
        ''' consumed a WM_INPUT message, and False for every other message.
        ''' </summary>
        Public Function WndProc(ByRef m As System.Windows.Forms.Message) As Boolean
            Dim bHandled As Boolean = False

            Select Case m.Msg
                Case WM_INPUT
                    ' input message
                    If (Not m_objRawKeyboard Is Nothing) Then
                        ' Only reached after the raw keyboard exists, which the constructor
                        ' guarantees.
                        bHandled = m_objRawKeyboard.ProcessMessage(m)
                    End If

            End Select

            Return bHandled
        End Function

        Public Property SupportVerifone() As Boolean
            Get
                Return m_bSupportVerifone
            End Get
            Set(ByVal value As Boolean)
                m_bSupportVerifone = value
            End Set
        End Property

        Public Sub Flush()
            If Not m_objKeyboardData Is Nothing Then
                m_objKeyboardData.Flush()
            End If
        End Sub

        Public Property Scanner1CommsMode() As eCommsMode
            Get
                Return m_objKeyboardData.Scanner1CommsMode
            End Get
            Set(ByVal value As eCommsMode)
                m_objKeyboardData.Scanner1CommsMode = value
            End Set
        End Property

        Public Property Scanner2CommsMode() As eCommsMode
            Get
                Return m_objKeyboardData.Scanner2CommsMode
            End Get
            Set(ByVal value As eCommsMode)
                m_objKeyboardData.Scanner2CommsMode = value
            End Set
        End Property

        Public Property DallasCommsMode() As eCommsMode
            Get
                Return m_objKeyboardData.DallasCommsMode
            End Get
            Set(ByVal value As eCommsMode)
                m_objKeyboardData.DallasCommsMode = value
            End Set
        End Property

#End Region

#Region "Safe Event Calling Methods"

        Public Event OnKeyPress(ByVal sender As Object, ByVal e As cKeyboardWedge.WedgeKeyPressEventArgs)
        Private Delegate Sub DelegateSafeRaiseEventOnKeyPress(ByVal sender As Object, ByVal e As cKeyboardWedge.WedgeKeyPressEventArgs)

        ''' <summary>
        ''' Same marshalling as SafeRaiseEventOnPacketRecieved, but SuspendEvents does not affect
        ''' it.
        ''' </summary>
        Public Sub SafeRaiseEventOnKeyPress(ByVal sender As Object, ByVal e As cKeyboardWedge.WedgeKeyPressEventArgs)
            If Not Me.BaseForm Is Nothing Then
                If Me.BaseForm.InvokeRequired Then

                    ' Make your delegate
                    Dim d As New DelegateSafeRaiseEventOnKeyPress(AddressOf Me.SafeRaiseEventOnKeyPress)

                    Try
                        Me.BaseForm.Invoke(d, New Object() {sender, e})
                    Catch ex As Exception
                    End Try
                Else
                    RaiseEvent OnKeyPress(sender, e)
                End If
            Else
                RaiseEvent OnKeyPress(sender, e)
            End If
        End Sub

        Public Event OnUnhandledData(ByVal sender As Object, ByVal e As cKeyboardWedge.UnHandledDataEventArgs)
        Private Delegate Sub DelegateSafeRaiseEventOnUnHandledData(ByVal sender As Object, ByVal e As cKeyboardWedge.UnHandledDataEventArgs)

        ''' <summary>
        ''' Same marshalling for OnUnhandledData, not affected by SuspendEvents.
        ''' </summary>
        Public Sub SafeRaiseEventOnUnhandledData(ByVal sender As Object, ByVal e As cKeyboardWedge.UnHandledDataEventArgs)
            If Not Me.BaseForm Is Nothing Then
                If Me.BaseForm.InvokeRequired Then

                    ' Make your delegate
                    Dim d As New DelegateSafeRaiseEventOnUnHandledData(AddressOf Me.SafeRaiseEventOnUnhandledData)

                    Try
                        Me.BaseForm.Invoke(d, New Object() {sender, e})
                    Catch ex As Exception
                    End Try
                Else
                    RaiseEvent OnUnhandledData(sender, e)
                End If
            Else
                RaiseEvent OnUnhandledData(sender, e)
            End If
        End Sub

        Public Event OnBufferCleared(ByVal sender As Object, ByVal e As EventArgs)
        Private Delegate Sub DelegateSafeRaiseEventOnBufferCleared(ByVal sender As Object, ByVal e As EventArgs)

        ''' <summary>
        ''' Same marshalling for OnBufferCleared, not affected by SuspendEvents.
        ''' </summary>
        Public Sub SafeRaiseEventOnBufferCleared(ByVal sender As Object, ByVal e As EventArgs)
            If Not Me.BaseForm Is Nothing Then
                If Me.BaseForm.InvokeRequired Then

                    ' Make your delegate
                    Dim d As New DelegateSafeRaiseEventOnBufferCleared(AddressOf Me.SafeRaiseEventOnBufferCleared)

                    Try
                        Me.BaseForm.Invoke(d, New Object() {sender, e})
                    Catch ex As Exception
                    End Try
                Else
                    RaiseEvent OnBufferCleared(sender, e)
                End If
            Else
                RaiseEvent OnBufferCleared(sender, e)
            End If
        End Sub

#End Region

#Region "Public Methods"

        ''' <summary>
        ''' Passes a form key press to the wedge while the instance is open and no raw key is held
        ''' down, and returns True when the wedge took the key. Before OpenInstance has set
        ''' InstanceOpened it returns False and the key is left to the form.
        ''' </summary>
        Public Function AddData(ByVal e As KeyPressEventArgs) As Boolean
            Dim bHandledWedgeInput As Boolean = False
            If Me.InstanceOpened Then
                If (Not IsKeyDown) Then
                    m_objKeyboardData.Data = e
                    bHandledWedgeInput = True
                End If
            End If

            Return bHandledWedgeInput

        End Function

        Public Sub ProcessString(ByVal szData As String)
            m_objKeyboardData.ProcessString(szData)
        End Sub

#End Region

#Region "Property Get Set MEthods"

        Public Property BaseForm() As Form
            Get
                Return Me.m_objBaseForm
            End Get
            Set(ByVal Value As Form)
                Me.m_objBaseForm = Value
            End Set

        End Property

        Public Property InstanceGUID() As String
            Get
                Return m_szInstanceGUID
            End Get
            Set(ByVal value As String)
                m_szInstanceGUID = value
            End Set
        End Property

        ''' <summary>
        ''' Never returns Nothing, so CloseInstance can read its Length without a null check.
        ''' </summary>
        Public Property PreviousInstanceGUID() As String
            Get
                If (m_szPreviousInstanceGUID Is Nothing) Then
                    Return String.Empty
                Else
                    Return m_szPreviousInstanceGUID
                End If
            End Get
            Set(ByVal value As String)
                m_szPreviousInstanceGUID = value
            End Set
        End Property

        ''' <summary>
        ''' Set by CloseInstance and cleared by OpenInstance. The outer OpenInstance and
        ''' CloseInstance use it to pick which instances to close or reopen.
        ''' </summary>
        Public ReadOnly Property InstanceClosed() As Boolean
            Get
                Return m_bInstanceclosed
            End Get
        End Property

#End Region

#Region "Instance Methods"

        ''' <summary>
        ''' Closes the wedge and the raw keyboard and marks the instance closed. It stays registered
        ''' in the outer registry; only the outer CloseInstance removes it.
        ''' </summary>
        Public Sub CloseInstance()
            m_objKeyboardData.Close(False)
            m_objRawKeyboard.Close()
            m_bInstanceclosed = True
        End Sub

        ''' <summary>
        ''' Reopens the wedge under this instance's GUID and sets up the raw keyboard for proximity.
        ''' In Hidkeys mode two fixed device filters for eProximityTag with a CR terminator are
        ''' added, and the raw reader is opened on BaseForm's window handle if it is not already
        ''' open. In any other mode those filters are removed.
        ''' </summary>
        Public Sub OpenInstance()
            m_bInstanceclosed = False

            m_objKeyboardData.Open(Me.InstanceGUID, m_szAppPath)

            If Me.ProximityCommsMode = eCommsMode.Hidkeys Then
                ' The last argument passes on ProximityReadCardSerialAsHex, which the outer
                ' OpenInstance copies from the proximity record.
                m_objRawKeyboard.AddFilter("5131", "2007", cKeyboardWedge.ReaderTypes.eProximityTag, vbCr, True, cLog.eLogType.Hidkeys, Me.ProximityReadCardSerialAsHex)
                m_objRawKeyboard.AddFilter("FFFF", "0035", cKeyboardWedge.ReaderTypes.eProximityTag, vbCr, True, cLog.eLogType.Hidkeys, Me.ProximityReadCardSerialAsHex)

                If Not m_objRawKeyboard.IsOpen Then
                    m_objRawKeyboard.Open(Me.m_objBaseForm.Handle, m_szInstanceGUID, m_szAppPath)
                End If
            Else
                m_objRawKeyboard.RemoveFilter("5131", "2007")
                m_objRawKeyboard.RemoveFilter("FFFF", "0035")
            End If
        End Sub

        ''' <summary>
        ''' Each instance gets a new GUID, used as its key in the outer registry, and its own wedge
        ''' and raw keyboard objects.
        ''' </summary>
        Public Sub New()
            MyBase.New()

            m_objKeyboardData = New cKeyboardWedge
            m_objRawKeyboard = New cRawKeyboardInput

            m_szInstanceGUID = Guid.NewGuid.ToString
        End Sub

#End Region

#Region "Common Methods"

        ''' <summary>
        ''' Looks up the clerk for one read. cMagCardConfig.GetCardType classifies the tracks, and
        ''' only the Clerk type yields an OffsetString. If that string is empty, the first non-empty
        ''' track (1, then 2, then 3) is used instead. Mag swipes and barcodes are matched by swipe
        ''' code, Dallas reads by Dallas code. A miss gives a localised "Not Found" message that
        ''' names the code.
        ''' </summary>
        Public Function GetClerk(ByVal eSwipeType As cKeyboardWedge.ReaderTypes, ByVal szTrack1Data As String, ByVal szTrack2Data As String, ByVal szTrack3Data As String, ByVal objThisEcr As cECRRec) As cGetClerkResult
            Dim objRet As New cGetClerkResult
            Dim szClerkKey As String = String.Empty
            Dim objClerk As New cClerk
            Dim szError As String = String.Empty
            Dim objMagCfg As New cMagCardConfig
            Dim szCardString As String = String.Empty
            Dim objCardResult As cMagCardConfig.cGetCardTypeResult

            ' eNoDeviceRead returns the default result: no clerk, no error and "0".
            If eSwipeType = cKeyboardWedge.ReaderTypes.eNoDeviceRead Then
                Return objRet
            End If

            objCardResult = objMagCfg.GetCardType(m_szAppPath, eSwipeType, szTrack1Data, szTrack2Data, szTrack3Data, objThisEcr, cMagCardConfig.eNumCardTypes.Offset)

            Select Case objCardResult.m_eCardType
                Case cMagCardConfig.eNumCardTypes.Clerk
                    szCardString = objMagCfg.OffsetString
                Case Else
                    szError = cUsrTxt.Txt("Card Is Not A Clerk Card")
            End Select

            ' The fallback to raw tracks runs even when the card type was rejected, but the error
            ' test below then skips any lookup.
            If szCardString.Length = 0 Then
                If (szTrack1Data.Length > 0) Then
                    szCardString = szTrack1Data
                End If
            End If

            If szCardString.Length = 0 Then
                If (szTrack2Data.Length > 0) Then
                    szCardString = szTrack2Data
                End If
            End If

            If szCardString.Length = 0 Then
                If (szTrack3Data.Length > 0) Then
                    szCardString = szTrack3Data
                End If
            End If

            ' With no error but all three tracks empty, the result comes back with no clerk and no
            ' error.
            If szError.Length = 0 Then
                If szCardString.Length > 0 Then
                    Select Case eSwipeType
                        Case cKeyboardWedge.ReaderTypes.eMagSwipe
                            objRet.m_objClerk = objClerk.FindClerkBySwipeCardCode(szCardString)
                        Case cKeyboardWedge.ReaderTypes.eDallasKey
                            objRet.m_objClerk = objClerk.FindClerkByDallasCode(szCardString)
                        Case cKeyboardWedge.ReaderTypes.eBarCodeScanner
                            objRet.m_objClerk = objClerk.FindClerkBySwipeCardCode(szCardString)
                    End Select

                    If Not objRet.m_objClerk Is Nothing Then
                        objRet.m_szReturnString = CStr(objRet.m_objClerk.ClerkID)
                    Else
                        Select Case eSwipeType
                            Case cKeyboardWedge.ReaderTypes.eMagSwipe
                                szError = cUsrTxt.Txt("Card") & " " & szCardString & " " & cUsrTxt.Txt("Not Found")
                            Case cKeyboardWedge.ReaderTypes.eDallasKey
                                szError = cUsrTxt.Txt("Dallas Code") & " " & szCardString & " " & cUsrTxt.Txt("Not Found")
                            Case cKeyboardWedge.ReaderTypes.eBarCodeScanner
                                szError = cUsrTxt.Txt("Card") & " " & szCardString & " " & cUsrTxt.Txt("Not Found")

                            ' A proximity tag matches no lookup case, so m_objClerk stays Nothing
                            ' and the error becomes "Unknown Type" followed by the enum name.
                            Case Else
                                szError = cUsrTxt.Txt("Unknown Type") & " " & eSwipeType.ToString
                        End Select

                        objRet.m_szError = szError
                    End If
                End If
            Else
                objRet.m_szError = szError
            End If

            Return objRet
        End Function

        ''' <summary>
        ''' MSRSerialReadThread calls this. The wedge parses the text and raises its events, which
        ''' this instance relays through the Safe* methods.
        ''' </summary>
        Public Sub ProcessStream(ByVal szStream As String, ByVal bClearIfNotHandled As Boolean, ByVal bFromSerial As Boolean)
            m_objKeyboardData.ProcessStream(szStream, bClearIfNotHandled, bFromSerial)
        End Sub

#End Region

#Region "Common Events"

        ''' <summary>
        ''' Each wedge event is relayed through its Safe* method, so handlers run on the form's
        ''' thread even when the event is raised elsewhere.
        ''' </summary>
        Private Sub m_objKeyboardData_OnBufferCleared(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_objKeyboardData.OnBufferCleared
            SafeRaiseEventOnBufferCleared(sender, e)
        End Sub

        Private Sub m_objKeyboardData_OnKeyPress(ByVal sender As Object, ByVal e As cKeyboardWedge.WedgeKeyPressEventArgs) Handles m_objKeyboardData.OnKeyPress
            SafeRaiseEventOnKeyPress(sender, e)
        End Sub

        Private Sub m_objKeyboardData_OnUnHandledData(ByVal sender As Object, ByVal e As cKeyboardWedge.UnHandledDataEventArgs) Handles m_objKeyboardData.OnUnHandledData
            SafeRaiseEventOnUnhandledData(sender, e)
        End Sub

        Private Sub m_objKeyboardData_OnPacketRecieved(ByVal sender As Object, ByVal e As cKeyboardWedge.PacketRecievedEventArgs) Handles m_objKeyboardData.OnPacketRecieved
            SafeRaiseEventOnPacketRecieved(sender, e)
        End Sub

#End Region

#Region "Objects Events And Properties"

        ''' <summary>
        ''' Gates only OnPacketRecieved, whether the packet came from a reader thread, the wedge or
        ''' the raw keyboard.
        ''' </summary>
        Public Property SuspendEvents() As Boolean
            Get
                Return m_bSuspendEvents
            End Get
            Set(ByVal value As Boolean)
                m_bSuspendEvents = value
            End Set
        End Property

        ''' <summary>
        ''' Pressing Print starts a scan on each cHoneywellDriver scanner that exists and is not
        ''' already scanning. KeyUp cancels a scan in progress, so a scan lasts while the key is
        ''' held. e.Handled is set whenever a scanner exists. Sleep(0) gives up the rest of the time
        ''' slice before the driver calls.
        ''' </summary>
        Private Sub m_objBaseForm_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles m_objBaseForm.KeyDown
            System.Threading.Thread.Sleep(0)

            Try
                ' Each scanner has its own Try, so an error from the first does not keep the
                ' second from starting.
                If Not m_objHoneyWellScanner1 Is Nothing AndAlso e.KeyCode = Keys.Print Then
                    If Not m_objHoneyWellScanner1.InScan Then
                        m_objHoneyWellScanner1.ScanBarcode()
                    End If
                    e.Handled = True
                End If
            Catch ex As Exception

            End Try

            Try
                If Not m_objHoneyWellScanner2 Is Nothing AndAlso e.KeyCode = Keys.Print Then
                    If Not m_objHoneyWellScanner2.InScan Then
                        m_objHoneyWellScanner2.ScanBarcode()
                    End If
                    e.Handled = True
                End If
            Catch ex As Exception

            End Try

        End Sub
        ''' <summary>
        ''' Releasing Print cancels any scan that is still running on either scanner. Each has its
        ''' own Try for the same reason as in KeyDown.
        ''' </summary>
        Private Sub m_objBaseForm_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles m_objBaseForm.KeyUp
            System.Threading.Thread.Sleep(0)

            Try
                If Not m_objHoneyWellScanner1 Is Nothing AndAlso e.KeyCode = Keys.Print Then
                    If m_objHoneyWellScanner1.InScan Then
                        m_objHoneyWellScanner1.CancelScanBarcode()
                    End If
                    e.Handled = True
                End If
            Catch ex As Exception

            End Try

            Try
                If Not m_objHoneyWellScanner2 Is Nothing AndAlso e.KeyCode = Keys.Print Then
                    If m_objHoneyWellScanner2.InScan Then
                        m_objHoneyWellScanner2.CancelScanBarcode()
                    End If
                    e.Handled = True
                End If
            Catch ex As Exception

            End Try

        End Sub

        ''' <summary>
        ''' Turns a finished raw-keyboard buffer into a packet. DeviceType is cast straight to
        ''' ReaderTypes, so it must hold a ReaderTypes value such as the eProximityTag given to the
        ''' filters. The three tracks are passed through unchanged.
        ''' </summary>
        Private Sub m_objRawKeyboard_OnBuffer(ByVal sender As Object, ByVal e As cRawKeyboardInput.KeyBufferEventArgs) Handles m_objRawKeyboard.OnBuffer
            Dim eRd As cKeyboardWedge.ReaderTypes = CType(e.DeviceType, cKeyboardWedge.ReaderTypes)

            Dim objArgs As New cKeyboardWedge.PacketRecievedEventArgs(eRd, e.Track1, e.Track2, e.Track3)

            SafeRaiseEventOnPacketRecieved(sender, objArgs)
        End Sub

#End Region

    End Class

End Class
