' Wraps a single fingerprint reader for two jobs, chosen by the mode passed to InitReader:
' identifying a person by matching a live capture against stored templates, and building a new
' enrollment template from several captures. InitReader opens the first reader found and
' StartCapture begins asynchronous capture. Each result arrives in m_objReader_On_Captured, which
' either matches or accumulates, and reports through OnScan or UpdateStatus; Close cancels capture
' and disposes the reader. LoadTemplates fills the shared template table, keyed "clerk:finger",
' from a BioTemplates folder, and converts older .bin and plain .XML files into encrypted .dat
' files on the way. GetStatus keeps a snapshot of the last result code, reader status and reader
' count so that it can flag and raise changes.
Imports System.IO
Imports DPUruNet

Public Class cNewBioMetricV2
    ''' <summary>
    ''' The key passed to cUtilities.Encrypt when writing .dat files and saved enrollment templates,
    ''' and to cUtilities.Decrypt when LoadTemplates reads .dat files back, so writing and reading
    ''' must use the same value.
    ''' </summary>
    Private m_szKey As String = "<ENCRYPTION_KEY>"

    ''' <summary>
    ''' Declared WithEvents so that m_objReader_On_Captured is attached to whichever reader object
    ''' is assigned here. InitReader replaces it with the first enumerated reader and DisposeReader
    ''' sets it back to Nothing.
    ''' </summary>
    Private WithEvents m_objReader As Reader = Nothing
    ''' <summary>
    ''' Managed thread id recorded when Open succeeds, and 0 until then. StartCapture, StopCapture,
    ''' ResetReader and DisposeReader compare it with the calling thread only to write a log line; a
    ''' mismatch does not stop the call.
    ''' </summary>
    Private m_lThreadID As Integer

    ''' <summary>
    ''' Returned by GetStatus. It starts as DP_DEVICE_FAILURE / DP_STATUS_FAILURE, and each Changed
    ''' flag is set when its value differs from the snapshot kept in the m_eLast… and
    ''' m_iLastReaderCount fields.
    ''' </summary>
    Public Class cGetStatusResult
        Public m_bError As Boolean
        Public m_szError As String
        Public m_eResultCode As Constants.ResultCode
        Public m_bSupported As Boolean
        Public m_eReaderStatus As Constants.ReaderStatuses
        ''' <summary>
        ''' 1 only when a reader object exists and its GetStatus returned DP_SUCCESS. It is the
        ''' enumerated count when no reader object exists, and it stays 0 otherwise.
        ''' </summary>
        Public m_iReaderCount As Integer = 0

        Public m_bReadersChanged As Boolean
        Public m_bResultCodeChanged As Boolean
        Public m_bReaderStatusChanged As Boolean
    End Class

    Public Class cMonitorStatusResult
        Public m_iStatus As Integer
        Public m_iReaderStatus As Integer
        Public m_bChanged As Boolean
        Public m_iReaderCount As Integer
    End Class

    ''' <summary>
    ''' Set True only after CaptureAsync returns DP_SUCCESS and cleared by StopCapture. StopCapture
    ''' skips CancelCapture entirely while this is False.
    ''' </summary>
    Private m_bCaptureEnabled As Boolean = False
    Private m_bBeepEnabled As Boolean = False

    ''' <summary>
    ''' Template table keyed by the string "clerk:finger", e.g. "15:2", with cBioTemplates values.
    ''' LoadTemplates fills it, DeleteBioTemplates removes a clerk's entries, and verification
    ''' captures scan it. Hashtable enumeration order is not defined, so the order in which
    ''' templates are compared is not fixed.
    ''' </summary>
    Private m_CollTemplates As New Hashtable
    Private m_szAppPath As String = String.Empty

    ''' <summary>
    ''' Zero or negative means "use the default" through the MinScore property.
    ''' </summary>
    Private m_iMinScore As Integer = 0

    Private Const DPFJ_PROBABILITY_ONE As Integer = &H7FFFFFFF
    Private Const PROBABILITY_ONE As Integer = &H7FFFFFFF

    Private Const VERSION_NO As Integer = 2

    ''' <summary>
    ''' When False, verification stops at the first template scoring below MinScore. When True,
    ''' every template is compared and the reported clerk is the one from the last matching template
    ''' visited.
    ''' </summary>
    Private m_bScanAll As Boolean
    ''' <summary>
    ''' Cleared at the start of every verification capture and filled with one cScoreResults per
    ''' template whose comparison succeeded; ScoreResult exposes this same instance.
    ''' </summary>
    Private m_arrScores As New Hashtable

    Public Property ScanAll() As Boolean
        Get
            Return m_bScanAll
        End Get
        Set(ByVal value As Boolean)
            m_bScanAll = value
        End Set
    End Property

    ''' <summary>
    ''' True only after a successful Open. DisposeReader clears it, and InitReader clears it when
    ''' the flag is set but no reader object exists.
    ''' </summary>
    Private m_bReaderOpen As Boolean = False

    ''' <summary>
    ''' One entry per clerk and finger. m_objv1Template and m_arrBytes come from a .bin file, and
    ''' m_objv2Template comes from an .XML or .dat file; only m_objv2Template is used for matching.
    ''' </summary>
    Public Class cBioTemplates
        Public m_objv1Template As DPFP.Template
        Public m_objv2Template As Fmd
        Public m_lClerk As Long
        Public m_lFinger As Long
        Public m_arrBytes As Byte()
        Public Sub New(ByVal lClerkID As Long, ByVal lFinger As Long)
            m_lClerk = lClerkID
            m_lFinger = lFinger
        End Sub
    End Class
    ''' <summary>
    ''' Raised once per verification capture. The clerk id argument is positive on a match and 0 for
    ''' no match, a read error or an exception.
    ''' </summary>
    Public Event OnScan(ByVal sender As Object, ByVal e As BioMetricVerifyEventArgs)
    ''' <summary>
    ''' Raised from CheckCaptureResult when a capture comes back canceled together with
    ''' DP_DEVICE_FAILURE.
    ''' </summary>
    Public Event OnReaderDisconnected(ByVal sender As Object, ByVal e As BioMetricVerifyEventArgs)
    Public Event OnDLLError(ByVal sender As Object, ByVal e As BioMetricVerifyEventArgs)
    ''' <summary>
    ''' Raised only by GetStatus(True), and only when a value differs from the stored snapshot.
    ''' </summary>
    Public Event OnStatusChange(ByVal sender As Object, ByVal e As BioMetricStatusEventArgs)
    ''' <summary>
    ''' Carries the enrollment progress and result messages produced in enrollment mode.
    ''' </summary>
    Public Event UpdateStatus(ByVal sender As Object, ByVal e As BioMetricEnrollmentEventArgs)

    ''' <summary>
    ''' Feature sets collected in enrollment mode. ResetTemplate clears them, and StartCapture calls
    ''' ResetTemplate, so every new capture session starts from zero.
    ''' </summary>
    Private m_arrPreenrollmentFmds As New List(Of Fmd)
    Private m_bTemplateComplete As Boolean
    Private m_objResultEnrollment As DataResult(Of Fmd)
    ''' <summary>
    ''' Number of captures collected before an enrollment attempt is made. After
    ''' DP_ENROLLMENT_NOT_READY it grows by one, so with the default 4 the fifth capture triggers a
    ''' second attempt that uses all five. ResetTemplate does not restore it, so the raised value
    ''' stays until MaxReads is set again.
    ''' </summary>
    Private m_iMaxReads As Integer = 4
    Private m_iRetryCount As Integer = 0

    ''' <summary>
    ''' eVerification and eEnrollment are aliases with the values 1 and 2, so On_Captured treats
    ''' them exactly like eOpenReader and eOpenEnrollment. In eClosed mode, captures fall through
    ''' the Select and are only logged.
    ''' </summary>
    Public Enum eOpenMode As Byte
        eClosed = 0
        eOpenReader = 1
        eOpenEnrollment = 2
        eVerification = eOpenReader
        eEnrollment = eOpenEnrollment
    End Enum
    Private m_eMode As eOpenMode = eOpenMode.eClosed

    Public Property AppPath() As String
        Get
            If m_szAppPath Is Nothing Then Return String.Empty
            Return m_szAppPath
        End Get
        Set(ByVal value As String)
            m_szAppPath = value
        End Set
    End Property

    ''' <summary>
    ''' Polls the reader every 500 ms for up to about 5 seconds while it reports BUSY, and exits at
    ''' once when the status is anything else, is Nothing, or reading it throws. Each round calls
    ''' GetStatus(False), which can calibrate the reader and updates the change snapshot without
    ''' raising an event. Nothing is returned, so callers must check the status themselves
    ''' afterwards.
    ''' </summary>
    Public Sub WaitForReady()
        If m_objReader Is Nothing Then Exit Sub
        Dim dtEnd As Date = Now.AddSeconds(5)
        Do Until Now > dtEnd
            Try
                If m_objReader.Status IsNot Nothing AndAlso m_objReader.Status.Status = Constants.ReaderStatuses.DP_STATUS_BUSY Then
                    Me.GetStatus(False)
                    Threading.Thread.Sleep(500)
                Else
                    Exit Do
                End If
            Catch ex As Exception
                Exit Do
            End Try
        Loop

        ' The final state is only logged here; a reader still BUSY after the timeout is left as it
        ' is.
        If m_objReader.Status IsNot Nothing Then
            If m_objReader.Status.Status = Constants.ReaderStatuses.DP_STATUS_BUSY Then
                cBioLog.Log(m_szAppPath, "WaitForReply Status Error: " & m_objReader.Status.Status.ToString)
            Else
                cBioLog.Log(m_szAppPath, "WaitForReply Status OK: " & m_objReader.Status.Status.ToString)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Tries up to 5 enumerations, 500 ms apart. The first non-empty collection is returned at
    ''' once, with objRes marked OK and its error cleared. Otherwise the last result, which may be
    ''' Nothing or empty, is returned, and objRes.m_szError keeps the message of the last exception.
    ''' </summary>
    Private Function GetReaders(ByRef objRes As cBioMetricFuncionResult) As ReaderCollection
        Dim arrReaders As ReaderCollection = Nothing
        For i As Integer = 1 To 5
            Try
                arrReaders = ReaderCollection.GetReaders()
            Catch ex As Exception
                cBioLog.Log(m_szAppPath, "GetReaders EX: " & ex.Message)
                objRes.m_szError = ex.Message
            End Try
            If arrReaders Is Nothing = False Then
                If arrReaders.Count > 0 Then
                    objRes.m_bOK = True
                    objRes.m_szError = String.Empty
                    Return arrReaders
                End If
            End If
            ' Also sleeps after the fifth failed attempt, so a machine with no reader waits about
            ' 2.5 seconds here.
            Threading.Thread.Sleep(500)
        Next
        Return arrReaders
    End Function

    ''' <summary>
    ''' Mode, beep setting and path are stored before anything else, so even a call that reuses an
    ''' open reader switches the capture mode. If a reader is already open, it must be READY within
    ''' WaitForReady's timeout and GetStatus must not report DP_INVALID_DEVICE; the call then
    ''' returns without reopening. Otherwise any old reader object is closed, the first enumerated
    ''' reader is opened with exclusive priority, the opening thread is recorded, and the reader is
    ''' given time to leave BUSY. iLevel is only written to the log.
    ''' </summary>
    Public Function InitReader(ByVal szAppPath As String, ByVal iLevel As Integer, ByVal eMode As eOpenMode, ByVal bBeepEnabled As Boolean) As cBioMetricFuncionResult
        Dim objRes As New cBioMetricFuncionResult
        objRes.m_bOK = False
        objRes.m_szError = String.Empty

        m_eMode = eMode
        m_bBeepEnabled = bBeepEnabled
        m_szAppPath = szAppPath

        ' Reuse path: a reader left open by an earlier call is checked rather than reopened.
        If m_bReaderOpen = True Then
            Me.WaitForReady()

            If m_objReader IsNot Nothing Then
                If m_objReader.Status IsNot Nothing Then
                    If m_objReader.Status.Status = Constants.ReaderStatuses.DP_STATUS_READY Then
                        objRes.m_bOK = True
                        objRes.m_szError = String.Empty
                    Else
                        cBioLog.Log(m_szAppPath, "In InitReader invalid Status Not Ready")
                        ' Close runs DisposeReader, which clears m_bReaderOpen, so execution falls
                        ' through to a full reopen below.
                        Me.Close()
                    End If
                Else
                    cBioLog.Log(m_szAppPath, "In InitReader No Status")
                    Me.Close()
                End If
            Else
                cBioLog.Log(m_szAppPath, "In InitReader Reader NULL")
                ' There is no object to dispose, so only the flag is cleared, which also leads to
                ' a reopen below.
                m_bReaderOpen = False
            End If
        End If

        ' Still open here means the reader reported READY. It is returned as OK unless GetStatus
        ' now gives DP_INVALID_DEVICE, in which case the failure is returned without attempting a
        ' reopen.
        If m_bReaderOpen = True Then
            Dim objStatus As cGetStatusResult = Me.GetStatus(False)
            If objStatus.m_eResultCode = Constants.ResultCode.DP_INVALID_DEVICE Then
                cBioLog.Log(m_szAppPath, "In InitReader But Reader Open But Status  = " & CInt(objStatus.m_eResultCode))
                objRes.m_bOK = False
                objRes.m_bDP_INVALID_DEVICE = True
                objRes.m_szError = objStatus.m_eResultCode.ToString
            Else
                cBioLog.Log(m_szAppPath, "In InitReader But Reader Open So Returning OK")
                objRes.m_bOK = True
                objRes.m_szError = String.Empty
            End If
            Return objRes
        End If

        ' Stays DP_DEVICE_FAILURE when no reader was found and Open was never called.
        Dim eRes As Constants.ResultCode = Constants.ResultCode.DP_DEVICE_FAILURE

        cBioLog.Log(m_szAppPath, "In InitReader")

        ' A reader object can exist while m_bReaderOpen is False, for example after a failed Open;
        ' it is closed so the new enumeration replaces it cleanly.
        If m_objReader Is Nothing = False Then
            cBioLog.Log(m_szAppPath, "In InitReader - Reader Exists !!")
            Me.Close()
        End If

        Dim objRdrs As ReaderCollection = GetReaders(objRes)
        If objRdrs Is Nothing = False Then
            If objRdrs.Count > 0 Then
                cBioLog.Log(m_szAppPath, "Reader Count = " & objRdrs.Count)
                ' Only the first reader is used; any further readers in the collection are
                ' ignored.
                m_objReader = objRdrs(0)
            Else
                cBioLog.Log(m_szAppPath, "Reader Count = " & objRdrs.Count)
                ' An exception message left by GetReaders takes priority over the generic text.
                If objRes.m_szError.Length = 0 Then
                    objRes.m_szError = "No Readers"
                End If
            End If
        Else
            If objRes.m_szError.Length = 0 Then
                objRes.m_szError = "No Readers Available"
            End If
        End If

        If Me.m_objReader Is Nothing = False Then
            If Me.m_objReader.Status Is Nothing = False Then
                cBioLog.Log(m_szAppPath, "InitReader Status = " & CInt(m_objReader.Status.Status))
            End If

            ' Exclusive priority is requested, so this instance holds the reader while it stays
            ' open.
            Dim eP As Constants.CapturePriority = Constants.CapturePriority.DP_PRIORITY_EXCLUSIVE

            Try
                cBioLog.Log(m_szAppPath, "InitReader Open On Level = " & iLevel & " Priority = " & CInt(eP))
                eRes = Me.m_objReader.Open(eP)
                ' Any non-success code from Open is flagged as m_bDP_INVALID_DEVICE, not just
                ' DP_INVALID_DEVICE itself.
                If eRes <> Constants.ResultCode.DP_SUCCESS Then
                    objRes.m_bOK = False
                    objRes.m_szError = eRes.ToString
                    objRes.m_bDP_INVALID_DEVICE = True
                    cBioLog.Log(m_szAppPath, "InitReader Open FAIL Level = " & iLevel)
                Else
                    m_lThreadID = Threading.Thread.CurrentThread.ManagedThreadId
                    cBioLog.Log(m_szAppPath, "InitReader Open ok Level = " & iLevel & " ThreadID = " & m_lThreadID)
                    m_bReaderOpen = True
                    objRes.m_bOK = True
                End If
            Catch ex As Exception
                cBioLog.Log(m_szAppPath, "InitReader ex: " & ex.Message)
                objRes.m_bOK = False
                objRes.m_szError = "Reader Open Error: " & ex.Message
            End Try

        End If

        ' On success, the status snapshot is refreshed and the reader is given time to leave BUSY;
        ' neither step changes the returned result.
        If objRes.m_bOK = True Then
            Dim objS As cGetStatusResult = Me.GetStatus(False)
            cBioLog.Log(m_szAppPath, "Out InitReader No Error Status = " & objS.m_eResultCode.ToString & " ReaderStatus = " & objS.m_eReaderStatus.ToString)
            Me.WaitForReady()
            cBioLog.Log(m_szAppPath, "Out InitReader OK")
        Else
            cBioLog.Log(m_szAppPath, "Out InitReader Error: " & objRes.m_szError)
        End If

        Return objRes
    End Function

    ''' <summary>
    ''' Cancels a running asynchronous capture. It does nothing without a reader or when no capture
    ''' was started. The thread check only logs. A failure in CancelCapture is logged, and
    ''' m_bCaptureEnabled is cleared in every case that reaches the cancel.
    ''' </summary>
    Public Sub StopCapture()
        If m_objReader Is Nothing Then Exit Sub

        If m_bCaptureEnabled = False Then Threading.Thread.Sleep(0) : Exit Sub


        If m_lThreadID = 0 OrElse m_lThreadID = Threading.Thread.CurrentThread.ManagedThreadId Then

        Else
            cBioLog.Log(m_szAppPath, "In StopCapture Verify cNewBioMetricv2 ThreadID " & m_lThreadID & " <> " & Threading.Thread.CurrentThread.ManagedThreadId)
        End If

        cBioLog.Log(m_szAppPath, "In StopCapture Verify v2")
        Try
            ' The 300 ms pause after cancelling gives the reader time before a following Dispose
            ' or a new capture.
            Me.m_objReader.CancelCapture()
            Threading.Thread.Sleep(300)
        Catch ex As Exception
            cBioLog.Log(m_szAppPath, "In StopCapture Ex: " & ex.Message)
        End Try

        cBioLog.Log(m_szAppPath, "Out StopCapture Verify v2")

        m_bCaptureEnabled = False

    End Sub

    ''' <summary>
    ''' Based on the status the reader itself reports, not on m_bReaderOpen. BUSY counts as open, so
    ''' True does not mean a capture can start immediately.
    ''' </summary>
    Public ReadOnly Property ReaderOpen As Boolean
        Get
            If Me.m_objReader Is Nothing = False Then
                If Me.m_objReader.Status Is Nothing = False Then
                    If Me.m_objReader.Status.Status = Constants.ReaderStatuses.DP_STATUS_READY Then Return True
                    If Me.m_objReader.Status.Status = Constants.ReaderStatuses.DP_STATUS_BUSY Then Return True
                End If
            End If
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Queries the reader and folds the answer into a cGetStatusResult. With a reader and a
    ''' non-success code, the status decides the action: BUSY waits 50 ms, NEED_CALIBRATION calls
    ''' Calibrate, and FAILURE marks an error. With no reader object, a single enumeration supplies
    ''' the reader count and the first reader's status. Every call then compares its result with the
    ''' stored snapshot, updates it, logs, and raises OnStatusChange only when asked and something
    ''' changed.
    ''' </summary>
    Public Function GetStatus(ByVal bRaiseEVent As Boolean) As cGetStatusResult
        Dim objRes As New cGetStatusResult
        objRes.m_szError = String.Empty
        objRes.m_eResultCode = Constants.ResultCode.DP_DEVICE_FAILURE
        objRes.m_eReaderStatus = Constants.ReaderStatuses.DP_STATUS_FAILURE

        If Me.m_objReader Is Nothing = False Then
            Try
                ' The returned code is stored as the result code, while the reader status is read
                ' separately from Status below; both feed the change detection.
                objRes.m_eResultCode = m_objReader.GetStatus()
            Catch ex As Exception
                cBioLog.Log(m_szAppPath, "GetStatus Ex: " & ex.Message)
                objRes.m_bError = True
                objRes.m_szError = "Failed To Get Status: " & ex.Message
            End Try

            If m_objReader.Status IsNot Nothing Then objRes.m_eReaderStatus = m_objReader.Status.Status

            If objRes.m_bError = False Then
                If objRes.m_eResultCode <> Constants.ResultCode.DP_SUCCESS Then
                    If Me.m_objReader Is Nothing = False Then
                        Select Case objRes.m_eReaderStatus
                            ' READY with a non-success result code needs no action here.
                            Case Constants.ReaderStatuses.DP_STATUS_READY ' This device is ready to capture samples
                            Case Constants.ReaderStatuses.DP_STATUS_BUSY ' This device is busy
                                Threading.Thread.Sleep(50)
                            Case Constants.ReaderStatuses.DP_STATUS_NEED_CALIBRATION ' This device needs to be calibrated. The application should call the Calibrate method at its earliest convenience.
                                Try
                                    m_objReader.Calibrate()
                                Catch ex As Exception
                                    cBioLog.Log(m_szAppPath, "GetStatus.Calibrate Ex: " & ex.Message)
                                    objRes.m_bError = True
                                    objRes.m_szError = "Failed To CALIBRATION Ex: " & ex.Message
                                End Try
                            Case Constants.ReaderStatuses.DP_STATUS_FAILURE
                                objRes.m_bError = True
                                objRes.m_szError = "DP_STATUS_FAILURE"
                        End Select
                    Else
                        objRes.m_bError = True
                        objRes.m_szError = objRes.m_eResultCode.ToString
                    End If
                Else
                    ' The reader count is 1 only on DP_SUCCESS. A result-code change from
                    ' DP_SUCCESS to any other code therefore also flips m_bReadersChanged, because
                    ' the count drops from 1 to 0.
                    objRes.m_iReaderCount = 1
                End If
            End If
        Else
            ' Reported as an error even when the enumeration below finds readers, because this
            ' instance has not opened one.
            objRes.m_bError = True
            objRes.m_szError = "No Reader"
            Dim objRCollection As ReaderCollection = Nothing
            Try
                ' A single enumeration attempt, unlike the five attempts in GetReaders.
                objRCollection = ReaderCollection.GetReaders()
            Catch ex As Exception
                cBioLog.Log(m_szAppPath, "GetReaders EX: " & ex.Message)
            End Try
            If objRCollection Is Nothing = False Then
                objRes.m_iReaderCount = objRCollection.Count
                If objRCollection.Count > 0 Then
                    Dim objV2 As Reader = objRCollection(0)
                    If objV2 Is Nothing = False Then
                        If objV2.Status Is Nothing = False Then
                            objRes.m_eReaderStatus = objV2.Status.Status
                        End If
                    End If
                End If
            End If
        End If

        ' The count stays -1 until the first call, which seeds all three snapshot values from its
        ' own result, so the first call never reports a change.
        If m_iLastReaderCount = -1 Then
            m_eLastResultCode = objRes.m_eResultCode
            m_eLastReaderStatus = objRes.m_eReaderStatus
            m_iLastReaderCount = objRes.m_iReaderCount
        End If

        Dim bChanged As Boolean = False

        ' Each value is compared and the snapshot updated on its own, so a given change is
        ' reported by exactly one call.
        If objRes.m_eResultCode <> m_eLastResultCode Then
            objRes.m_bResultCodeChanged = True
            bChanged = True
            m_eLastResultCode = objRes.m_eResultCode
        End If

        If objRes.m_eReaderStatus <> m_eLastReaderStatus Then
            objRes.m_bReaderStatusChanged = True
            bChanged = True
            m_eLastReaderStatus = objRes.m_eReaderStatus
        End If

        If objRes.m_iReaderCount <> m_iLastReaderCount Then
            objRes.m_bReadersChanged = True
            bChanged = True
            m_iLastReaderCount = objRes.m_iReaderCount
        End If

        cBioLog.Log(m_szAppPath, "GetStatus ReaderCount: " & objRes.m_iReaderCount & " ReaderStatus: " & objRes.m_eReaderStatus.ToString & " Status: " & objRes.m_eResultCode.ToString & " Err: " & objRes.m_bError & " Msg: " & objRes.m_szError)

        ' The snapshot above has already been updated even when no event is requested. A change
        ' first seen by a silent call, such as those from WaitForReady, InitReader or
        ' StartCapture, is therefore never raised by a later GetStatus(True).
        If bRaiseEVent = True Then
            If bChanged = True Then
                RaiseEvent OnStatusChange(Me, New BioMetricStatusEventArgs(2, objRes.m_eResultCode, objRes.m_iReaderCount))
            End If
        End If


        Return objRes
    End Function

    Public Property MaxReads() As Integer
        Get
            Return m_iMaxReads
        End Get
        Set(ByVal value As Integer)
            m_iMaxReads = value
        End Set
    End Property

    ''' <summary>
    ''' Converts each *.XML file in the BioTemplates folder into an encrypted .dat file with the
    ''' same base name. A source file is deleted only when its .dat was written, and unreadable or
    ''' empty XML files are left in place. The folder path is built by direct concatenation, so
    ''' szAppPath must end with a separator: "C:\App\" gives "C:\App\BioTemplates".
    ''' </summary>
    Private Sub EncryptFiles(ByVal szAppPath As String)

        Dim arrFiles() As String = Nothing
        Try
            arrFiles = Directory.GetFiles(szAppPath & "BioTemplates", "*.XML")
        Catch ex As Exception
            arrFiles = Nothing
        End Try
        If arrFiles Is Nothing Then Exit Sub

        Dim sr As StreamReader
        Dim arrDeleteList As New ArrayList
        For Each szFile As String In arrFiles
            Try
                sr = New StreamReader(szFile)
            Catch ex As Exception
                sr = Nothing
            End Try
            If sr Is Nothing = False Then
                Dim sz As String
                Try
                    sz = sr.ReadToEnd
                Catch ex As Exception
                    sz = String.Empty
                End Try
                cUtilities.CloseStreamReader(sr)
                If sz Is Nothing = False AndAlso sz.Length > 0 Then
                    If SaveNewEnc(szAppPath, szFile, sz) = True Then
                        arrDeleteList.Add(szFile)
                    End If
                End If
            End If
        Next

        ' Deletion happens after the loop. A failed delete is ignored, so that XML file is
        ' converted again on the next load and overwrites its .dat, because SaveNewEnc deletes any
        ' existing target first.
        For Each sz As String In arrDeleteList
            Try
                File.Delete(sz)
            Catch ex As Exception
            End Try
        Next

    End Sub

    ''' <summary>
    ''' Writes szXML encrypted with m_szKey to BioTemplates\&lt;base name&gt;.dat, e.g. "15-2-a.XML"
    ''' becomes "15-2-a.dat", after removing any existing file of that name. It returns True only
    ''' when the writer could be created; the callers then delete the source file.
    ''' </summary>
    Private Function SaveNewEnc(ByVal szAppPath As String, ByVal szFileName As String, ByVal szXML As String) As Boolean

        Dim szFile As String = szAppPath & "BioTemplates\" & System.IO.Path.GetFileNameWithoutExtension(szFileName) & ".dat"

        If System.IO.File.Exists(szFile) = True Then
            Try
                System.IO.File.Delete(szFile)
            Catch ex As Exception

            End Try
        End If

        Dim szText As String

        szText = cUtilities.Encrypt(szXML, m_szKey)

        Dim ts As System.IO.StreamWriter

        Try
            ts = New System.IO.StreamWriter(szFile, False)
        Catch ex As Exception
            ts = Nothing
        End Try

        If ts Is Nothing = False Then
            ts.Write(szText)
            cUtilities.CloseStreamWriter(ts)
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Removes every in-memory template belonging to lClerkID; files on disk are not touched, so
    ''' the next LoadTemplates brings them back. Keys are collected first because a Hashtable cannot
    ''' be modified while it is being enumerated.
    ''' </summary>
    Public Sub DeleteBioTemplates(ByVal lClerkID As Long)

        Dim arrDelete As New ArrayList
        For Each de As DictionaryEntry In m_CollTemplates
            Dim objB As cBioTemplates = de.Value
            If objB.m_lClerk = lClerkID Then
                arrDelete.Add(de.Key)
            End If
        Next

        For Each sz As String In arrDelete
            If Me.m_CollTemplates.ContainsKey(sz) = True Then
                m_CollTemplates.Remove(sz)
            End If
        Next

    End Sub


    ''' <summary>
    ''' Rebuilds the template table from the BioTemplates folder and creates the folder when it is
    ''' missing. EncryptFiles runs first, so plain XML files are already .dat before the scan
    ''' starts. Three passes follow, over .bin, .XML and .dat, and each parses clerk and finger from
    ''' the file name. Files that cannot be named, read or parsed are queued and deleted after all
    ''' passes. m_iTemplatesRead counts only matching templates that were deserialized.
    ''' </summary>
    Public Function LoadTemplates(ByVal szAppPath As String) As cLoadTemplatesResult
        Dim objRes As New cLoadTemplatesResult
        m_szAppPath = szAppPath

        Try
            If Directory.Exists(szAppPath & "BioTemplates") = False Then
                Directory.CreateDirectory(szAppPath & "BioTemplates")
            End If
        Catch ex As Exception
            objRes.m_bError = True
            objRes.m_szError = ex.Message
        End Try

        If objRes.m_bError = False Then

            EncryptFiles(szAppPath)

            Dim arrFiles() As String
            Dim szBinFile As String
            Dim szXMLFile As String
            Dim szClerk As String = String.Empty
            Dim szClerkFinger As String = String.Empty

            Dim lClerk As Long
            Dim lFinger As Long
            Dim fs As FileStream = Nothing
            Dim arrFilestoDelete As New ArrayList

            Dim objBT As cBioTemplates
            Dim szEncrypted As String

            ' The table is cleared only after the folder check succeeded, so a failed folder check
            ' leaves the previous templates loaded.
            m_CollTemplates.Clear()

            Try
                arrFiles = Directory.GetFiles(szAppPath & "BioTemplates", "*.bin")
            Catch ex As Exception
                arrFiles = Nothing
            End Try

            If arrFiles Is Nothing = False Then
                For Each szFile As String In arrFiles
                    szBinFile = szFile
                    szClerkFinger = String.Empty

                    Dim szR As String = System.IO.Path.GetFileName(szFile)
                    szClerkFinger = String.Empty

                    ' The name is split on '-'. "15-2-abc.bin" gives clerk 15 and finger 2, and
                    ' "15-abc.bin" gives clerk 15 and finger 0. Any other number of parts, such as
                    ' "15.bin" or "15-2-3-x.bin", leaves the finger empty, and the file is queued
                    ' for deletion.
                    Dim sz() As String = szR.Split("-"c)
                    Select Case sz.Length
                        Case 2
                            szClerk = sz(0)
                            szClerkFinger = "0"
                        Case 3
                            szClerk = sz(0)
                            szClerkFinger = sz(1)
                    End Select

                    If szClerkFinger Is Nothing = False AndAlso szClerkFinger.Length > 0 Then

                        If Not szClerk Is Nothing AndAlso szClerk.Length > 0 Then
                            Try
                                ' A clerk that is not numeric becomes 0, and the file is deleted
                                ' below; a finger that is not numeric just becomes finger 0.
                                lClerk = CLng(szClerk)
                            Catch ex As Exception
                                lClerk = 0
                            End Try
                            Try
                                lFinger = CLng(szClerkFinger)
                            Catch ex As Exception
                                lFinger = 0
                            End Try

                            ' Only positive clerk ids are kept; 0 or negative queues the file for
                            ' deletion.
                            If lClerk > 0 Then

                                Try
                                    fs = File.OpenRead(szBinFile)
                                Catch ex As Exception
                                    fs = Nothing
                                End Try

                                If fs Is Nothing = False Then

                                    ' .bin, .XML and .dat files that parse to the same clerk and
                                    ' finger share one entry, so a later pass replaces the
                                    ' matching template set by an earlier one.
                                    If m_CollTemplates.ContainsKey(lClerk & ":" & lFinger) Then
                                        objBT = m_CollTemplates(lClerk & ":" & lFinger)
                                    Else
                                        objBT = New cBioTemplates(lClerk, lFinger)
                                        m_CollTemplates.Add(lClerk & ":" & lFinger, objBT)
                                    End If

                                    ' A legacy template that fails to deserialize is set to
                                    ' Nothing, but its raw bytes are still read and imported
                                    ' below.
                                    objBT.m_objv1Template = New DPFP.Template
                                    Try
                                        objBT.m_objv1Template.DeSerialize(fs)
                                    Catch ex As Exception
                                        objBT.m_objv1Template = Nothing
                                    End Try

                                    ' The stream is rewound because DeSerialize advanced it. A
                                    ' 500-byte file gives an array with upper bound 499, which
                                    ' holds all 500 bytes.
                                    ReDim objBT.m_arrBytes(CInt(fs.Length - 1))
                                    fs.Position = 0
                                    fs.Read(objBT.m_arrBytes, 0, CInt(fs.Length))

                                    cUtilities.CloseFileStream(fs)

                                    Dim objR As DataResult(Of Fmd) = Nothing

                                    Try
                                        ' Converts the legacy bytes into a matching template. On
                                        ' success it is saved as an encrypted .dat, which the .dat
                                        ' pass later in this same call loads, and only then is the
                                        ' .bin queued for deletion. A .bin that fails import stays
                                        ' on disk and gives only a legacy template.
                                        objR = Importer.ImportFmd(objBT.m_arrBytes, Constants.Formats.Fmd.DP_REGISTRATION, Constants.Formats.Fmd.DP_REGISTRATION)
                                    Catch ex As Exception

                                    End Try

                                    If objR Is Nothing = False AndAlso objR.ResultCode = Constants.ResultCode.DP_SUCCESS Then
                                        Dim szDat As String = Nothing
                                        Try
                                            szDat = Fmd.SerializeXml(objR.Data)
                                        Catch ex As Exception
                                        End Try
                                        If szDat Is Nothing = False Then
                                            If SaveNewEnc(szAppPath, szFile, szDat) Then
                                                arrFilestoDelete.Add(szFile)
                                            End If
                                        End If
                                    End If

                                End If
                            Else
                                arrFilestoDelete.Add(szFile)
                            End If
                        Else
                            arrFilestoDelete.Add(szFile)
                        End If
                    Else
                        arrFilestoDelete.Add(szFile)
                    End If
                Next
            End If

            Dim sr As StreamReader = Nothing

            Try
                arrFiles = Directory.GetFiles(szAppPath & "BioTemplates", "*.XML")
            Catch ex As Exception
                arrFiles = Nothing
            End Try

            ' After EncryptFiles, only XML files it could not convert remain for this pass.
            If arrFiles Is Nothing = False Then
                For Each szFile As String In arrFiles
                    szXMLFile = szFile
                    szClerkFinger = String.Empty
                    Dim szXML As String = String.Empty
                    Dim szTxt As String = String.Empty

                    Dim szR As String = System.IO.Path.GetFileName(szFile)
                    szClerk = String.Empty
                    szClerkFinger = String.Empty

                    Dim sz() As String = szR.Split("-"c)
                    Select Case sz.Length
                        Case 2
                            szClerk = sz(0)
                            szClerkFinger = "0"
                        Case 3
                            szClerk = sz(0)
                            szClerkFinger = sz(1)
                    End Select

                    If szClerkFinger.Length > 0 Then

                        If Not szClerk Is Nothing AndAlso szClerk.Length > 0 Then
                            Try
                                lClerk = CLng(szClerk)
                            Catch ex As Exception
                                lClerk = 0
                            End Try
                            Try
                                lFinger = CLng(szClerkFinger)
                            Catch ex As Exception
                                lFinger = 0
                            End Try

                            If lClerk > 0 Then
                                Try
                                    sr = New StreamReader(szXMLFile)
                                Catch ex As Exception
                                    sr = Nothing
                                End Try
                                If sr Is Nothing = False Then

                                    szTxt = String.Empty

                                    ' The entry is created before the file is read, so a file that
                                    ' fails below still leaves an entry with no matching template.
                                    ' Verification skips such entries.
                                    If m_CollTemplates.ContainsKey(lClerk & ":" & lFinger) Then
                                        objBT = m_CollTemplates(lClerk & ":" & lFinger)
                                    Else
                                        objBT = New cBioTemplates(lClerk, lFinger)
                                        m_CollTemplates.Add(lClerk & ":" & lFinger, objBT)
                                    End If


                                    Try
                                        szTxt = sr.ReadToEnd
                                    Catch ex As Exception
                                        szTxt = String.Empty
                                    End Try
                                    cUtilities.CloseStreamReader(sr)

                                    If szTxt.Length > 0 Then
                                        Try
                                            ' A parse failure queues the file for deletion, while
                                            ' a success counts as one template read.
                                            objBT.m_objv2Template = Fmd.DeserializeXml(szTxt)
                                            objRes.m_iTemplatesRead += 1
                                        Catch ex As Exception
                                            arrFilestoDelete.Add(szFile)
                                        End Try
                                    Else
                                        arrFilestoDelete.Add(szFile)
                                    End If
                                End If
                            Else
                                arrFilestoDelete.Add(szFile)
                            End If
                        Else
                            arrFilestoDelete.Add(szFile)
                        End If
                    Else
                        arrFilestoDelete.Add(szFile)
                    End If
                Next
            End If


            Try
                arrFiles = Directory.GetFiles(szAppPath & "BioTemplates", "*.dat")
            Catch ex As Exception
                arrFiles = Nothing
            End Try
            ' The .dat pass also picks up files written earlier in this call, both by EncryptFiles
            ' and by the .bin conversion.
            If arrFiles Is Nothing = False Then
                For Each szFile As String In arrFiles
                    szXMLFile = szFile
                    szClerkFinger = String.Empty
                    Dim szXML As String = String.Empty
                    Dim szTxt As String = String.Empty

                    Dim szR As String = System.IO.Path.GetFileName(szFile)
                    szClerk = String.Empty
                    szClerkFinger = String.Empty

                    Dim sz() As String = szR.Split("-"c)
                    Select Case sz.Length
                        Case 2
                            szClerk = sz(0)
                            szClerkFinger = "0"
                        Case 3
                            szClerk = sz(0)
                            szClerkFinger = sz(1)
                    End Select

                    If szClerkFinger.Length > 0 Then

                        If Not szClerk Is Nothing AndAlso szClerk.Length > 0 Then
                            Try
                                lClerk = CLng(szClerk)
                            Catch ex As Exception
                                lClerk = 0
                            End Try
                            Try
                                lFinger = CLng(szClerkFinger)
                            Catch ex As Exception
                                lFinger = 0
                            End Try

                            If lClerk > 0 Then
                                Try
                                    sr = New StreamReader(szXMLFile)
                                Catch ex As Exception
                                    sr = Nothing
                                End Try
                                If sr Is Nothing = False Then

                                    szEncrypted = String.Empty
                                    szTxt = String.Empty

                                    If m_CollTemplates.ContainsKey(lClerk & ":" & lFinger) Then
                                        objBT = m_CollTemplates(lClerk & ":" & lFinger)
                                    Else
                                        objBT = New cBioTemplates(lClerk, lFinger)
                                        m_CollTemplates.Add(lClerk & ":" & lFinger, objBT)
                                    End If


                                    Try
                                        szTxt = sr.ReadToEnd
                                    Catch ex As Exception
                                        szTxt = String.Empty
                                    End Try
                                    cUtilities.CloseStreamReader(sr)

                                    If szTxt.Length > 0 Then
                                        ' Files are decrypted with m_szKey before parsing. If the
                                        ' decrypted text does not parse as a template, the file is
                                        ' queued for deletion.
                                        szEncrypted = cUtilities.Decrypt(szTxt, m_szKey)
                                        Try
                                            objBT.m_objv2Template = Fmd.DeserializeXml(szEncrypted)
                                            objRes.m_iTemplatesRead += 1
                                        Catch ex As Exception
                                            arrFilestoDelete.Add(szFile)
                                        End Try
                                    Else
                                        arrFilestoDelete.Add(szFile)
                                    End If

                                End If
                            Else
                                arrFilestoDelete.Add(szFile)
                            End If
                        Else
                            arrFilestoDelete.Add(szFile)
                        End If
                    Else
                        arrFilestoDelete.Add(szFile)
                    End If
                Next
            End If

            ' All deletions run after every pass, so a .bin converted above is only removed once
            ' its .dat has had the chance to load. Delete errors are ignored.
            For Each sz As String In arrFilestoDelete
                Try
                    File.Delete(sz)
                Catch ex As Exception

                End Try
            Next

        End If


        Return objRes
    End Function

    ''' <summary>
    ''' Disposes the reader and clears both m_objReader and m_bReaderOpen, even when Dispose throws;
    ''' the exception is only logged. The thread check and the status are logged only.
    ''' </summary>
    Private Sub DisposeReader()
        cBioLog.Log(m_szAppPath, "In cNewBioMetricV2 DisposeReader")
        If Me.m_objReader Is Nothing = False Then

            If Me.m_lThreadID = 0 OrElse Me.m_lThreadID = Threading.Thread.CurrentThread.ManagedThreadId Then

            Else
                cBioLog.Log(m_szAppPath, "In DisposeReader cNewBioMetricv2 ThreadID " & Me.m_lThreadID & " <> " & Threading.Thread.CurrentThread.ManagedThreadId)
            End If

            If Me.m_objReader.Status Is Nothing Then
            Else
                cBioLog.Log(m_szAppPath, "In DisposeReader Status = " & CInt(Me.m_objReader.Status.Status))
            End If

            cBioLog.Log(m_szAppPath, "In DisposeReader Proc")

            Try
                m_objReader.Dispose()
            Catch ex As Exception
                cBioLog.Log(m_szAppPath, "DisposeReader Ex: " & ex.Message)
            End Try

            cBioLog.Log(m_szAppPath, "Out DisposeReader Proc")
            m_bReaderOpen = False
            m_objReader = Nothing

        End If
        cBioLog.Log(m_szAppPath, "Out cNewBioMetricV2 DisposeReader")
    End Sub

    ''' <summary>
    ''' Returns the live table, which the next verification capture clears and refills.
    ''' </summary>
    Public ReadOnly Property ScoreResult() As Hashtable
        Get
            Return m_arrScores
        End Get
    End Property

    ''' <summary>
    ''' Falls back to 21475 when the stored value is 0 or negative. A comparison counts as a match
    ''' when its score is below this value: a score of 1000 matches, and 30000 does not.
    ''' </summary>
    Public Property MinScore() As Integer
        Get
            If m_iMinScore <= 0 Then
                Return 21475
            End If
            Return m_iMinScore
        End Get
        Set(ByVal value As Integer)
            m_iMinScore = value
        End Set
    End Property

    ''' <summary>
    ''' Handles each capture result according to m_eMode. Verification extracts features, compares
    ''' them with every stored template, records scores and raises OnScan. Enrollment collects
    ''' feature sets until MaxReads is reached, attempts an enrollment template, and reports through
    ''' UpdateStatus. Any exception inside a branch becomes an error event with a low beep instead
    ''' of leaving the handler.
    ''' </summary>
    Private Sub m_objReader_On_Captured(ByVal captureResult As CaptureResult) Handles m_objReader.On_Captured
        ' Starts as NO_FINGER so that the reported quality is defined even when captureResult is
        ' Nothing.
        Dim eQ As Constants.CaptureQuality = Constants.CaptureQuality.DP_QUALITY_NO_FINGER

        cBioLog.Log(m_szAppPath, "In On_Captured Mode: " & CByte(m_eMode))


        Dim szStatus As String = String.Empty

        Select Case m_eMode

            Case eOpenMode.eOpenReader
                Try

                    If captureResult Is Nothing = False Then
                        eQ = captureResult.Quality
                    End If

                    Dim iScore As Integer
                    ' Scores from the previous capture are discarded before any comparison.
                    m_arrScores.Clear()

                    If CheckCaptureResult(captureResult) Then
                        cBioLog.Log(m_szAppPath, "In On_Captured A finger was captured")

                        ' The raw image data is converted to ANSI feature data; only a successful
                        ' conversion is compared against the templates.
                        Dim resultConversion As DataResult(Of Fmd) = FeatureExtraction.CreateFmdFromFid(captureResult.Data, Constants.Formats.Fmd.ANSI)
                        If resultConversion.ResultCode = Constants.ResultCode.DP_SUCCESS Then

                            If Me.BeepEnabled = True Then
                                Dim objB As New cBeep(7000, 260)
                                objB.DoBeep()
                            End If

                            Dim lC As Long = 0

                            For Each de As DictionaryEntry In m_CollTemplates

                                Dim objBT As cBioTemplates = de.Value

                                ' Reset for every template, so after the loop iScore holds the
                                ' score of the last comparison made, and that is the score passed
                                ' in the OnScan arguments.
                                iScore = 0

                                If objBT Is Nothing Then
                                    Continue For
                                End If

                                If objBT.m_objv2Template Is Nothing Then
                                    Continue For
                                End If

                                ' Compares the captured features with the stored template, using
                                ' index 0 of each.
                                Dim objResult As DPUruNet.CompareResult = Comparison.Compare(resultConversion.Data, 0, objBT.m_objv2Template, 0)

                                If objResult Is Nothing = False Then
                                    iScore = objResult.Score

                                    If objResult.ResultCode = Constants.ResultCode.DP_SUCCESS Then
                                        Dim szRec As String = objBT.m_lClerk & ":" & objBT.m_lFinger
                                        ' Only the first score per key is kept. Keys are unique in
                                        ' the table, so in practice each template adds at most one
                                        ' entry per capture.
                                        If m_arrScores.ContainsKey(szRec) = False Then
                                            Dim objScore As New cScoreResults
                                            objScore.m_lClerkID = objBT.m_lClerk
                                            objScore.m_lFingerID = objBT.m_lFinger
                                            objScore.m_lScore = iScore
                                            objScore.m_iMinScore = Me.MinScore
                                            m_arrScores.Add(szRec, objScore)
                                        End If

                                        ' Lower scores mean closer matches; see MinScore for the
                                        ' threshold.
                                        If objResult.Score < MinScore Then
                                            lC = objBT.m_lClerk
                                            If ScanAll = False Then
                                                Exit For
                                            End If
                                        End If
                                    Else
                                        ' A failed comparison resets the reader and stops
                                        ' comparing; a clerk already matched earlier in the loop
                                        ' is still reported below.
                                        ResetReader()
                                        Exit For
                                    End If

                                End If

                            Next

                            ' A positive lC means at least one template scored below MinScore.
                            ' Otherwise the "not found" message includes the quality text whenever
                            ' the capture quality was not GOOD.
                            If lC > 0 Then
                                szStatus = "Clerk Found: " & lC
                                RaiseEvent OnScan(Me, New BioMetricVerifyEventArgs(lC, False, String.Empty, iScore, eQ, 2))
                            Else
                                If eQ <> Constants.CaptureQuality.DP_QUALITY_GOOD Then
                                    szStatus = "FingerPrint Not Found - Quality: " & Me.getQuality(eQ)
                                    RaiseEvent OnScan(Me, New BioMetricVerifyEventArgs(0, False, "FingerPrint Not Found - Quality: " & Me.getQuality(eQ), iScore, eQ, 2))
                                Else
                                    szStatus = "FingerPrint Not Found"
                                    RaiseEvent OnScan(Me, New BioMetricVerifyEventArgs(0, False, "FingerPrint Not Found", iScore, eQ, 2))
                                End If
                            End If
                        Else
                            ' Feature extraction failed: a low beep, an error event, and then a
                            ' reader reset.
                            cBioLog.Log(m_szAppPath, "In On_Captured Read Error: " & resultConversion.ResultCode.ToString & " - Quality: " & Me.getQuality(eQ))
                            If Me.BeepEnabled = True Then
                                Dim objB As New cBeep(1000, 300)
                                objB.DoBeep()
                            End If
                            szStatus = "Read Error: " & resultConversion.ResultCode.ToString & " - Quality: " & Me.getQuality(eQ)

                            RaiseEvent OnScan(Me, New BioMetricVerifyEventArgs(0, False, "Read Error: " & resultConversion.ResultCode.ToString & " - Quality: " & Me.getQuality(eQ), 0, eQ, 2))
                            ResetReader()
                        End If
                    Else
                        ' CheckCaptureResult rejected the capture, so an error event is raised
                        ' with its quality; the reader is not reset in this case.
                        cBioLog.Log(m_szAppPath, "In On_Captured Read Error Quality: " & Me.getQuality(eQ))
                        If Me.BeepEnabled = True Then
                            Dim objB As New cBeep(1000, 300)
                            objB.DoBeep()
                        End If
                        szStatus = "Read Error Quality: " & Me.getQuality(eQ)
                        RaiseEvent OnScan(Me, New BioMetricVerifyEventArgs(0, False, "Read Error Quality: " & Me.getQuality(eQ), 0, eQ, 2))
                    End If

                Catch ex As Exception
                    cBioLog.Log(m_szAppPath, "In On_Captured Exception: " & ex.Message)
                    If Me.BeepEnabled = True Then
                        Dim objB As New cBeep(1000, 300)
                        objB.DoBeep()
                    End If
                    szStatus = "Ex: " & ex.Message
                    RaiseEvent OnScan(Me, New BioMetricVerifyEventArgs(0, False, ex.Message, 0, eQ, 2))
                End Try

            Case eOpenMode.eOpenEnrollment
                Try
                    If captureResult Is Nothing = False Then
                        eQ = captureResult.Quality
                    End If

                    If CheckCaptureResult(captureResult) Then
                        Dim resultConversion As DataResult(Of Fmd) = FeatureExtraction.CreateFmdFromFid(captureResult.Data, Constants.Formats.Fmd.ANSI)

                        If resultConversion.ResultCode = Constants.ResultCode.DP_SUCCESS Then
                            If Me.BeepEnabled = True Then
                                ' A short confirmation beep, sent through the native API rather
                                ' than cBeep.
                                NativeMethods.BeepAPI(1000, 100)
                            End If

                            m_arrPreenrollmentFmds.Add(resultConversion.Data)
                            ' The remaining count is MaxReads minus the captures collected: with 4
                            ' reads, the second capture reports "Remaining 2". After a not-ready
                            ' retry it reports 0 for the extra capture.
                            RaiseEvent UpdateStatus(Me, New BioMetricEnrollmentEventArgs("A Finger Was Captured - Remaining " & (m_iMaxReads - m_arrPreenrollmentFmds.Count) & " Quality: " & Me.getQuality(eQ), eQ, 2))
                            ' ">=" rather than "=" means every capture after a not-ready result
                            ' triggers another attempt, each with all the captures collected so
                            ' far.
                            If m_arrPreenrollmentFmds.Count >= m_iMaxReads Then

                                m_objResultEnrollment = DPUruNet.Enrollment.CreateEnrollmentFmd(Constants.Formats.Fmd.ANSI, m_arrPreenrollmentFmds)

                                Select Case m_objResultEnrollment.ResultCode
                                    Case Constants.ResultCode.DP_SUCCESS
                                        ' Marks the template as ready. SaveTemplate serializes
                                        ' m_objResultEnrollment, so it should be called only while
                                        ' TemplateComplete is True.
                                        m_bTemplateComplete = True
                                        RaiseEvent UpdateStatus(Me, New BioMetricEnrollmentEventArgs("Fingerprint Verification Complete", eQ, 2))
                                    Case Constants.ResultCode.DP_ENROLLMENT_NOT_READY
                                        ' Not enough consistent captures yet: one more read is
                                        ' required and the retry counter goes up. Both values
                                        ' persist across ResetTemplate.
                                        m_iMaxReads += 1
                                        m_iRetryCount += 1
                                        RaiseEvent UpdateStatus(Me, New BioMetricEnrollmentEventArgs("Finger Set Not Matched - Retry " & Me.m_iRetryCount, eQ, 2))
                                    Case Else
                                        RaiseEvent UpdateStatus(Me, New BioMetricEnrollmentEventArgs("Enrolment Was Unsuccessful " & m_objResultEnrollment.ResultCode.ToString, eQ, 2))
                                        ' Any other enrollment failure discards the collected
                                        ' captures, so the count starts again from zero against
                                        ' the current MaxReads.
                                        ResetTemplate()
                                End Select

                            End If
                        Else
                            If Me.BeepEnabled = True Then
                                Dim objB As New cBeep(1000, 300)
                                objB.DoBeep()
                            End If
                            RaiseEvent UpdateStatus(Me, New BioMetricEnrollmentEventArgs("Error:  " & resultConversion.ResultCode.ToString, eQ, 2))
                            ResetReader()
                        End If
                    Else
                        If Me.BeepEnabled = True Then
                            Dim objB As New cBeep(1000, 300)
                            objB.DoBeep()
                        End If
                        RaiseEvent UpdateStatus(Me, New BioMetricEnrollmentEventArgs("Read Error Quality: " & Me.getQuality(eQ), eQ, 2))
                    End If

                Catch ex As Exception
                    cBioLog.Log(m_szAppPath, "On_Captured Ex: " & ex.Message)
                    If Me.BeepEnabled = True Then
                        Dim objB As New cBeep(1000, 300)
                        objB.DoBeep()
                    End If
                    RaiseEvent UpdateStatus(Me, New BioMetricEnrollmentEventArgs("Error:  " & ex.Message, eQ, 2))
                End Try
        End Select


        cBioLog.Log(m_szAppPath, "Out On_Captured Status = " & szStatus)


    End Sub

    Public Property BeepEnabled() As Boolean
        Get
            Return m_bBeepEnabled
        End Get
        Set(ByVal value As Boolean)
            m_bBeepEnabled = value
        End Set
    End Property

    ''' <summary>
    ''' Clears only the collected captures and the completion flag; m_objResultEnrollment, MaxReads
    ''' and the retry counter keep their values.
    ''' </summary>
    Public Sub ResetTemplate()
        m_bTemplateComplete = False
        m_arrPreenrollmentFmds.Clear()

    End Sub

    ''' <summary>
    ''' Starts an asynchronous ANSI capture at the reader's first listed resolution; the results
    ''' arrive in On_Captured. Any partial enrollment is discarded first. An active capture is not
    ''' checked for, so a second call just logs the thread and calls CaptureAsync again. The
    ''' GetStatus call here only logs, and its outcome does not stop the capture.
    ''' </summary>
    Public Function StartCapture() As cBioMetricFuncionResult
        Dim objResult As New cBioMetricFuncionResult
        objResult.m_bOK = False
        objResult.m_szError = String.Empty

        cBioLog.Log(m_szAppPath, "In StartCapture")

        Me.ResetTemplate()

        If Me.m_objReader Is Nothing = False Then
            If m_bCaptureEnabled = True Then
                If m_lThreadID = 0 OrElse m_lThreadID = Threading.Thread.CurrentThread.ManagedThreadId Then
                Else
                    cBioLog.Log(m_szAppPath, "In StartCapture cNewBioMetricv2 ThreadID " & Me.m_lThreadID & " <> " & Threading.Thread.CurrentThread.ManagedThreadId)
                End If
            End If

            Try
                Dim objS As cGetStatusResult = Me.GetStatus(False)
                If objS.m_bError = True Then
                    cBioLog.Log(m_szAppPath, "In StartCapture Verify GetStatus Ret: " & objS.m_szError)
                Else
                    cBioLog.Log(m_szAppPath, "In StartCapture Verify GetStatus Ret: " & objS.m_eResultCode.ToString)
                End If

                Dim r As Constants.ResultCode

                Try
                    ' Resolutions(0) is the first resolution the reader reports; an empty list
                    ' throws, and the exception is caught just below.
                    r = Me.m_objReader.CaptureAsync(Constants.Formats.Fid.ANSI, Constants.CaptureProcessing.DP_IMG_PROC_DEFAULT, Me.m_objReader.Capabilities.Resolutions(0))

                    If r <> Constants.ResultCode.DP_SUCCESS Then
                        objResult.m_szError = r.ToString
                    Else
                        objResult.m_bOK = True
                        m_bCaptureEnabled = True
                    End If

                Catch ex As Exception
                    cBioLog.Log(m_szAppPath, "StartCapture Ex: " & ex.Message)
                    r = Constants.ResultCode.DP_DEVICE_FAILURE
                    objResult.m_szError = "StartCapture Exception: " & ex.Message
                End Try


            Catch ex As Exception
                cBioLog.Log(m_szAppPath, "StartCapture Ex2: " & ex.Message)
                objResult.m_szError = ex.Message
            End Try
        Else
            objResult.m_szError = "Reader Not Open"
        End If

        If objResult.m_bOK = True Then
            cBioLog.Log(m_szAppPath, "Out StartCapture")
        Else
            cBioLog.Log(m_szAppPath, "Out StartCapture Error: " & objResult.m_szError)
        End If
        Return objResult
    End Function

    ''' <summary>
    ''' Resets the reader after a failed comparison or a failed feature extraction. An exception is
    ''' logged and not rethrown, and the thread check only logs.
    ''' </summary>
    Private Sub ResetReader()
        If m_objReader Is Nothing Then Exit Sub
        cBioLog.Log(m_szAppPath, "In ResetReader")

        If Me.m_lThreadID = 0 OrElse Me.m_lThreadID = Threading.Thread.CurrentThread.ManagedThreadId Then

        Else
            cBioLog.Log(m_szAppPath, "In ResetReader cNewBioMetricv2 ThreadID " & Me.m_lThreadID & " <> " & Threading.Thread.CurrentThread.ManagedThreadId)
        End If

        Try
            m_objReader.Reset()
        Catch ex As Exception
            cBioLog.Log(m_szAppPath, "ResetReader Ex: " & ex.Message)
        End Try

        cBioLog.Log(m_szAppPath, "Out ResetReader")

    End Sub

    Public ReadOnly Property TemplateComplete() As Boolean
        Get
            Return m_bTemplateComplete
        End Get
    End Property

    ''' <summary>
    ''' Deletes every file in szFolder that matches szMask, ignoring files that cannot be deleted; a
    ''' missing folder is skipped.
    ''' </summary>
    Private Function DeleteFilesFromFolder(ByVal szFolder As String, ByVal szMask As String) As Long
        Dim lC As Long = 0
        If Directory.Exists(szFolder) = True Then
            Dim arrFiles() As String
            Try
                arrFiles = Directory.GetFiles(szFolder, szMask)
            Catch ex As Exception
                arrFiles = Nothing
            End Try
            If arrFiles Is Nothing = False AndAlso arrFiles.Length > 0 Then
                For Each sz As String In arrFiles
                    Try
                        File.Delete(sz)
                    Catch ex As Exception
                    End Try
                Next
            End If
        End If
        Return lC
    End Function

    ''' <summary>
    ''' Writes the finished enrollment template as XML encrypted with m_szKey. Any existing file is
    ''' deleted first, so when there is nothing to save, the old file is gone and False is returned.
    ''' LoadTemplates reads the file back only if it is a .dat in BioTemplates named like
    ''' "15-2-x.dat".
    ''' </summary>
    Public Function SaveTemplate(ByVal szFile As String) As Boolean

        If File.Exists(szFile) Then
            Try
                File.Delete(szFile)
            Catch ex As Exception
            End Try
        End If

        Dim ts As StreamWriter = Nothing
        Dim szXML As String = String.Empty

        If Me.m_objResultEnrollment Is Nothing = False Then
            Try
                szXML = Fmd.SerializeXml(m_objResultEnrollment.Data)
            Catch ex As Exception
            End Try
        End If

        ' Empty when no enrollment result exists or when serialization threw.
        If szXML.Length > 0 Then

            Dim szText As String
            szText = cUtilities.Encrypt(szXML, m_szKey)

            Try
                ts = New StreamWriter(szFile, False)
            Catch ex As Exception
                ts = Nothing
            End Try

            If ts Is Nothing = False Then
                ts.Write(szText)
                cUtilities.CloseStreamWriter(ts)
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If

    End Function
    ''' <summary>
    ''' Change-detection snapshot used by GetStatus. A count of -1 marks that no call has been made
    ''' yet, and that call seeds all three values.
    ''' </summary>
    Private m_iLastReaderCount As Integer = -1
    Private m_eLastResultCode As Constants.ResultCode = CType(-1, Constants.ResultCode)
    Private m_eLastReaderStatus As Constants.ReaderStatuses = CType(-1, Constants.ReaderStatuses)

    ''' <summary>
    ''' Cancels any capture, then disposes the reader; with no reader, both steps only write log
    ''' lines. InitReader also calls this to reopen a reader that is not ready.
    ''' </summary>
    Public Sub Close()
        cBioLog.Log(m_szAppPath, "In cNewBioMetricV2 Close")
        Me.StopCapture()
        Me.DisposeReader()
        cBioLog.Log(m_szAppPath, "Out cNewBioMetricV2 Close")
    End Sub

    ''' <summary>
    ''' Accepts a capture only when it is not Nothing, carries data and reports DP_SUCCESS. A
    ''' canceled capture with DP_DEVICE_FAILURE additionally raises OnReaderDisconnected, and it is
    ''' still rejected because its result code is not success.
    ''' </summary>
    Public Function CheckCaptureResult(ByVal captureResult As CaptureResult) As Boolean
        Dim bRet As Boolean = False
        If captureResult Is Nothing Then Return bRet
        If captureResult.Quality = Constants.CaptureQuality.DP_QUALITY_CANCELED AndAlso captureResult.ResultCode = Constants.ResultCode.DP_DEVICE_FAILURE Then
            RaiseEvent OnReaderDisconnected(Me, New BioMetricVerifyEventArgs(0, True, "Reader REmoved", 0, 0, 2))
        End If

        If captureResult.Data Is Nothing = False Then
            If captureResult.ResultCode = Constants.ResultCode.DP_SUCCESS Then
                bRet = True
            End If
        End If
        Return bRet
    End Function

    ''' <summary>
    ''' Turns a capture quality into display text, with "Unknown Quality" for any other value. As
    ''' the default property it can also be read as obj(quality).
    ''' </summary>
    Default Public ReadOnly Property getQuality(ByVal eQuality As Constants.CaptureQuality) As String
        Get
            Select Case eQuality
                Case Constants.CaptureQuality.DP_QUALITY_GOOD
                    Return "Good"
                Case Constants.CaptureQuality.DP_QUALITY_CANCELED
                    Return "Canceled"
                Case Constants.CaptureQuality.DP_QUALITY_FAKE_FINGER
                    Return "Fake Finger"
                Case Constants.CaptureQuality.DP_QUALITY_FINGER_OFF_CENTER
                    Return "Finger Off Centre"
                Case Constants.CaptureQuality.DP_QUALITY_FINGER_TOO_HIGH
                    Return "Finger Too High"
                Case Constants.CaptureQuality.DP_QUALITY_FINGER_TOO_LEFT
                    Return "Finger Too Left"
                Case Constants.CaptureQuality.DP_QUALITY_FINGER_TOO_LOW
                    Return "Finger Too Low"
                Case Constants.CaptureQuality.DP_QUALITY_FINGER_TOO_RIGHT
                    Return "Finger Too Right"
                Case Constants.CaptureQuality.DP_QUALITY_NO_FINGER
                    Return "No Finger"
                Case Constants.CaptureQuality.DP_QUALITY_READER_DIRTY
                    Return "Reader Dirty"
                Case Constants.CaptureQuality.DP_QUALITY_READER_FAILED
                    Return "Reader Failed"
                Case Constants.CaptureQuality.DP_QUALITY_SCAN_SKEWED
                    Return "Reader Scan Skewed"
                Case Constants.CaptureQuality.DP_QUALITY_SCAN_TOO_FAST
                    Return "Scan Too Fast"
                Case Constants.CaptureQuality.DP_QUALITY_SCAN_TOO_LONG
                    Return "Scan Too Long"
                Case Constants.CaptureQuality.DP_QUALITY_SCAN_TOO_SHORT
                    Return "Scan Too Short"
                Case Constants.CaptureQuality.DP_QUALITY_SCAN_TOO_SLOW
                    Return "Scan Too Slow"
                Case Constants.CaptureQuality.DP_QUALITY_SCAN_WRONG_DIRECTION
                    Return "Scan Wrong Direction"
                Case Constants.CaptureQuality.DP_QUALITY_TIMED_OUT
                    Return "Timed Out"
                Case Else
                    Return "Unknown Quality"
            End Select
        End Get
    End Property

End Class
